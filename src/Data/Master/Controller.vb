' Describes one door controller device: its identity, type, door list and count, network or serial
' connection settings, anti-passback and interlock values, flags, a native device handle and a
' previous name. Every property directly reads or writes its private field. The object does no
' connecting, validation or conversion itself; it only carries this state between the code that
' loads, edits and uses it.
Imports Microsoft.VisualBasic

Namespace Data.Master
    Public Class Controller

#Region "Variables"

        Private mControllerId As Integer
        ''' <summary>
        ''' String fields have no initialiser and read back as Nothing until assigned.
        ''' </summary>
        Private mControllerName As String
        Private mType As String
        Private mDoors As String
        Private mBuildingLocationId As Integer
        Private mRecordStatus As Integer
        ''' <summary>
        ''' Starts as Nothing, so callers must assign a list before adding door ids through
        ''' DoorIdList.
        ''' </summary>
        Private mDoorIdList As ArrayList
        ''' <summary>
        ''' The count is text and is not derived from DoorIdList, so the two can differ unless the
        ''' caller keeps them in step.
        ''' </summary>
        Private mDoorCount As String
        ''' <summary>
        ''' Network and serial settings are both kept as text side by side. This class does not
        ''' choose between them or parse the port number or baud rate.
        ''' </summary>
        Private mIPAddress As String
        Private mIPPortNo As String
        ''' <summary>
        ''' AntiPassBack and InterLock are plain Integers that default to 0 and have no range check.
        ''' </summary>
        Private mAntiPassBack As Integer
        Private mAntiPassBackSettingsInfo As String
        Private mBaudRate As String
        Private mSerialPortNo As String
        ''' <summary>
        ''' Boolean flags default to False when not set.
        ''' </summary>
        Private mIsTCTIP As Boolean
        Private mAutoSynchronizeDeviceTime As Boolean
        Private mSwitchTwoDoorTwoWay As Boolean
        ''' <summary>
        ''' Defaults to IntPtr.Zero until a handle is assigned. The class does not open, close or
        ''' release the handle.
        ''' </summary>
        Private mdevhandle As IntPtr
        ''' <summary>
        ''' Kept apart from mControllerName. Setting ControllerName leaves this field unchanged, so
        ''' it holds the earlier name only if a caller copies it across.
        ''' </summary>
        Private mPreviousControllerName As String
        Private mInterLock As Integer

#End Region

        Public Property InterLock() As Integer
            Get
                Return mInterLock
            End Get
            Set(ByVal value As Integer)
                mInterLock = value
            End Set
        End Property

        Public Property PreviousControllerName() As String
            Get
                Return mPreviousControllerName
            End Get
            Set(ByVal value As String)
                mPreviousControllerName = value
            End Set
        End Property


        Public Property devhandle() As IntPtr
            Get
                Return mdevhandle
            End Get
            Set(ByVal value As IntPtr)
                mdevhandle = value
            End Set
        End Property

        Public Property AutoSynchronizeDeviceTime() As Boolean
            Get
                Return mAutoSynchronizeDeviceTime
            End Get
            Set(ByVal value As Boolean)
                mAutoSynchronizeDeviceTime = value
            End Set
        End Property

        Public Property SwitchTwoDoorTwoWay() As Boolean
            Get
                Return mSwitchTwoDoorTwoWay
            End Get
            Set(ByVal value As Boolean)
                mSwitchTwoDoorTwoWay = value
            End Set
        End Property

        Public Property IsTCTIP() As Boolean
            Get
                Return mIsTCTIP
            End Get
            Set(ByVal value As Boolean)
                mIsTCTIP = value
            End Set
        End Property

        Public Property IPAddress() As String
            Get
                Return mIPAddress
            End Get
            Set(ByVal value As String)
                mIPAddress = value
            End Set
        End Property

        Public Property IPPortNo() As String
            Get
                Return mIPPortNo
            End Get
            Set(ByVal value As String)
                mIPPortNo = value
            End Set
        End Property

        Public Property BaudRate() As String
            Get
                Return mBaudRate
            End Get
            Set(ByVal value As String)
                mBaudRate = value
            End Set
        End Property

        Public Property SerialPortNo() As String
            Get
                Return mSerialPortNo
            End Get
            Set(ByVal value As String)
                mSerialPortNo = value
            End Set
        End Property

        Public Property AntiPassBack() As Integer
            Get
                Return mAntiPassBack
            End Get
            Set(ByVal value As Integer)
                mAntiPassBack = value
            End Set
        End Property

        Public Property AntiPassBackSettingsInfo() As String
            Get
                Return mAntiPassBackSettingsInfo
            End Get
            Set(ByVal value As String)
                mAntiPassBackSettingsInfo = value
            End Set
        End Property

        Public Property DoorCount() As String
            Get
                Return mDoorCount
            End Get
            Set(ByVal value As String)
                mDoorCount = value
            End Set
        End Property

        ''' <summary>
        ''' Returns and replaces the list by reference, so edits made through the returned ArrayList
        ''' change this controller's list directly.
        ''' </summary>
        Public Property DoorIdList() As ArrayList
            Get
                Return mDoorIdList
            End Get
            Set(ByVal value As ArrayList)
                mDoorIdList = value
            End Set
        End Property

        Public Property ControllerId() As Integer
            Get
                Return mControllerId
            End Get
            Set(ByVal value As Integer)
                mControllerId = value
            End Set
        End Property
        Public Property ControllerName() As String
            Get
                Return mControllerName
            End Get
            Set(ByVal value As String)
                mControllerName = value
            End Set
        End Property
        Public Property Doors() As String
            Get
                Return mDoors
            End Get
            Set(ByVal value As String)
                mDoors = value
            End Set
        End Property
        Public Property Type() As String
            Get
                Return mType
            End Get
            Set(ByVal value As String)
                mType = value
            End Set
        End Property
        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal value As Integer)
                mRecordStatus = value
            End Set
        End Property
        Public Property BuildingLocationId() As Integer
            Get
                Return mBuildingLocationId
            End Get
            Set(ByVal value As Integer)
                mBuildingLocationId = value
            End Set
        End Property
    End Class
End Namespace
