Option Strict Off
Namespace Data.Master
    ''' <summary>
    ''' Flat holder for one employee record. Most text fields start as empty strings, so reads give
    ''' "" rather than Nothing. The notification flag and company logo are exceptions. Several
    ''' getters write a fallback value back into the field on first read, so reading changes state.
    ''' </summary>
    Public Class Employee


        ''' <summary>
        ''' Integer fields such as this one start at 0, and their getters return the field
        ''' unchanged. An Employee that was never filled therefore reports 0 for EmployeeId,
        ''' DepartmentId, GeofenceId, CompanyId, CategoryId and MasterId alike.
        ''' </summary>
        Private mEmployeeId As Integer
        ''' <summary>
        ''' NumericCode and StringCode are two separate text fields. Setting one never updates the
        ''' other, and nothing here checks that NumericCode holds only digits.
        ''' </summary>
        Private mNumericCode As String = ""
        Private mStringCode As String = ""
        Private mEmployeeName As String = ""
        ''' <summary>
        ''' EmployeeCode is free text with no format or uniqueness check. An unset code reads as an
        ''' empty string, not Nothing.
        ''' </summary>
        Private mEmployeeCode As String = ""
        Private mGender As String = ""
        Private mStatus As String = ""
        Private mDepartmentId As Integer
        Private mGeofenceId As Integer
        ''' <summary>
        ''' DepartmentSName, CategorySName and CompanySName are plain text kept beside their numeric
        ''' ids. The class never derives a name from an id, so each pair matches only if callers set
        ''' both.
        ''' </summary>
        Private mDepartmentSName As String = ""
        Private mCategorySName As String = ""
        Private mCompanySName As String = ""
        Private mCompanyAddress As String = ""
        Private mCompanyId As Integer
        Private mDesignation As String = ""
        Private mLocation As String = ""
        Private mCategoryId As Integer
        Private mEmployementType As String = ""
        Private mGrade As String = ""
        Private mTeam As String = ""
        ''' <summary>
        ''' DOJ, DOR, DOC and DOB start as 0001-01-01, the Date default, which their getters
        ''' replace.
        ''' </summary>
        Private mDOJ As Date
        Private mDOR As Date
        Private mDOC As Date
        Private mDeviceCode As String = ""
        Private mEmployeeRFIDNumber As String = ""
        Private mRemarks As String = ""
        Private mFatherName As String = ""
        Private mMotherName As String = ""
        Private mResidentialAddress As String = ""
        Private mPermanentAddress As String = ""
        Private mContactNo As String = ""
        Private mEmail As String = ""
        Private mDOB As Date
        Private mPlaceOfBirth As String = ""
        Private mNomenee2 As String = ""
        Private mNomenee1 As String = ""
        Private mBloodGroup As String = ""
        ''' <summary>
        ''' RecordStatus starts at 0 and accepts any Integer. No range is enforced here, and it is
        ''' independent of the Status text field.
        ''' </summary>
        Private mRecordStatus As Integer
        Private mLgoinName As String = ""
        ''' <summary>
        ''' This backs LoginPassword, while LoginNewPassword uses the separate mNewPassword field.
        ''' Setting one leaves the other untouched.
        ''' </summary>
        Private mPassword As String = ""
        ''' <summary>
        ''' No list is created here, so this stays Nothing until a list is assigned.
        ''' </summary>
        Private mEmployeeDepartmentList As ArrayList
        Private mEmployeeWorkPlace As String = ""
        Private mEmployeeExtensionNo As String = ""
        ''' <summary>
        ''' No initializer, unlike the strings around it, so this holds Nothing until set.
        ''' </summary>
        Private mIsRecieveNotification As String
        Private mHolidayGroup As Integer
        Private mShiftGroupId As Integer
        Private mShiftGroupSName As String = ""
        ''' <summary>
        ''' The roster id and roster name are stored independently, like the shift group pair.
        ''' Setting the id does not fill in the name.
        ''' </summary>
        Private mShiftRosterId As Integer
        Private mShiftRosterMasterName As String = ""
        Private mLastModifiedBy As String = ""
        Private mC1 As String = ""
        Private mEmployeeDevicePassword As String = ""
        Private mEmployeeDeviceGroup As String = ""
        Private mAadhaarNumber As String = ""
        ''' <summary>
        ''' This starts empty, so the first read of Privilege on a new Employee stores "0" here.
        ''' </summary>
        Private mPrivilege As String = ""
        ''' <summary>
        ''' Photo buffers start as Nothing, not as empty arrays.
        ''' </summary>
        Private mEmployeePic() As Byte = Nothing
        Private mEmployeeIDCardPhoto() As Byte = Nothing
        Private mEmployeeAadhaarPhoto() As Byte = Nothing
        Private mEmployeeEnrolledDevicePic() As Byte = Nothing
        Private mMasterId As Integer
        ''' <summary>
        ''' Assigning Nothing to an Integer gives 0, so the rule starts at 0.
        ''' </summary>
        Private mDeviceExpiryRule As Integer = Nothing
        ''' <summary>
        ''' This starts empty, so on a new Employee the first read of DeviceExpirySartDate stores
        ''' and returns "2000-01-01". The end-date field below behaves the same way with
        ''' "2025-01-01".
        ''' </summary>
        Private mDeviceExpirySartDate As String = ""
        Private mDeviceExpiryEndDate As String = ""
        ''' <summary>
        ''' This holds the text form of an Integer. Only the MigrateToOtherCryptography setter
        ''' writes it, and its getter converts it back with CInt.
        ''' </summary>
        Private mMigrateToOtherCryptography As String = ""
        Private mNewPassword As String = ""
        Private mMaritalStatus As String = ""
        Private mNationality As String = ""
        Private mPassportNumber As String = ""
        Private mOverallExperience As String = ""
        Private mQualifications As String = ""
        Private mReferenceDetail As String = ""
        Private mEmergencyContact As String = ""
        Private mSubDepartment As String = ""
        Private mDivision As String = ""
        ''' <summary>
        ''' Starts as the text "0" rather than an empty string.
        ''' </summary>
        Private mVerificationType As String = "0"

        '''Face Dentify Fields.......................
        Public RegAadhaar As String = ""
        ''' <summary>
        ''' Public fields with no getter logic and no fallback. Each starts as an empty string.
        ''' </summary>
        Public RegCategory As String = ""
        Public RegPosition As String = ""
        Public RegDepartment As String = ""
        Public RegPosting As String = ""
        Public RegDate As String = ""
        Public RegLocation As String = ""
        Public RegOfficerName As String = ""
        Public RegOdfficerDesignation As String = ""
        ''' <summary>
        ''' Four numbered groups follow, each with name, designation, department and organization
        ''' fields. The number is only part of each field name, so code that handles all four groups
        ''' must name every field explicitly.
        ''' </summary>
        Public RegPersonalName1 As String = ""
        Public RegPersonalDesignation1 As String = ""
        Public RegPersonalDepartment1 As String = ""
        Public RegPersonalOrganization1 As String = ""
        Public RegPersonalName2 As String = ""
        Public RegPersonalDesignation2 As String = ""
        Public RegPersonalDepartment2 As String = ""
        Public RegPersonalOrganization2 As String = ""
        Public RegPersonalName3 As String = ""
        Public RegPersonalDesignation3 As String = ""
        Public RegPersonalDepartment3 As String = ""
        Public RegPersonalOrganization3 As String = ""
        Public RegPersonalName4 As String = ""
        Public RegPersonalDesignation4 As String = ""
        Public RegPersonalDepartment4 As String = ""
        Public RegPersonalOrganization4 As String = ""
        '''Face Dentify Fields...............................................

        Public Property DeviceExpiryRule() As Integer
            Get
                ' Any Integer is accepted as the rule, with no range check. The rule does not
                ' affect what the two expiry date strings below return.
                Return Me.mDeviceExpiryRule
            End Get
            Set(ByVal value As Integer)
                Me.mDeviceExpiryRule = value
            End Set
        End Property

        ''' <summary>
        ''' A null or empty start date is replaced by "2000-01-01" and stored before it is returned,
        ''' so later reads see the stored default. The value stays a string and is not parsed here.
        ''' </summary>
        Public Property DeviceExpirySartDate() As String
            Get
                ' Nothing and "" both end up in the String.IsNullOrEmpty branch. After assigning
                ' either one, the next read returns "2000-01-01" and leaves it in the field.
                If IsDBNull(Me.mDeviceExpirySartDate) Then
                    mDeviceExpirySartDate = "2000-01-01"
                ElseIf String.IsNullOrEmpty(Me.mDeviceExpirySartDate) Then
                    Me.mDeviceExpirySartDate = "2000-01-01"
                End If
                ' Any other text, such as "abc" or "01/02/2024", is returned exactly as stored,
                ' because no parsing or format check happens here.
                Return Me.mDeviceExpirySartDate
            End Get
            Set(ByVal value As String)
                Me.mDeviceExpirySartDate = value
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as the start date, with "2025-01-01" as the fallback. Nothing here checks
        ''' that the end date falls after the start date.
        ''' </summary>
        Public Property DeviceExpiryEndDate() As String
            Get
                ' A new Employee therefore reads "2000-01-01" as the start and "2025-01-01" as the
                ' end unless both strings are assigned.
                If IsDBNull(Me.mDeviceExpiryEndDate) Then
                    mDeviceExpiryEndDate = "2025-01-01"
                ElseIf String.IsNullOrEmpty(Me.mDeviceExpiryEndDate) Then
                    Me.mDeviceExpiryEndDate = "2025-01-01"
                End If
                ' The value is returned as text. Comparing it with the start date as strings gives
                ' date order only when both use the zero-padded yyyy-MM-dd form.
                Return Me.mDeviceExpiryEndDate
            End Get
            Set(ByVal value As String)
                Me.mDeviceExpiryEndDate = value
            End Set
        End Property


        Public Property ShiftRosterId() As Integer
            Get
                Return Me.mShiftRosterId
            End Get
            Set(ByVal value As Integer)
                Me.mShiftRosterId = value
            End Set
        End Property

        Public Property ShiftRosterMasterName() As String
            Get
                ' The fallback fires only for DBNull. A new instance reads "" from the
                ' initializer, and a name set to Nothing through the setter is returned as
                ' Nothing.
                If IsDBNull(Me.mShiftRosterMasterName) Then
                    Me.mShiftRosterMasterName = ""
                End If
                Return Me.mShiftRosterMasterName
            End Get
            Set(ByVal value As String)
                Me.mShiftRosterMasterName = value
            End Set
        End Property
        Public Property MasterId() As Integer
            Get
                Return Me.mMasterId
            End Get
            Set(ByVal value As Integer)
                Me.mMasterId = value
            End Set
        End Property

        ''' <summary>
        ''' This uses the same DBNull-only fallback as ShiftRosterMasterName, so Nothing assigned
        ''' here comes back unchanged.
        ''' </summary>
        Public Property EmployeeDeviceGroup() As String
            Get
                If IsDBNull(Me.mEmployeeDeviceGroup) Then
                    Me.mEmployeeDeviceGroup = ""
                End If
                Return Me.mEmployeeDeviceGroup
            End Get
            Set(ByVal value As String)
                Me.mEmployeeDeviceGroup = value
            End Set
        End Property

        ''' <summary>
        ''' The device password is stored and returned as given text, separately from LoginPassword
        ''' and LoginNewPassword. Setting one of these three never changes another.
        ''' </summary>
        Public Property EmployeeDevicePassword() As String
            Get
                If IsDBNull(Me.mEmployeeDevicePassword) Then
                    Me.mEmployeeDevicePassword = ""
                End If
                Return Me.mEmployeeDevicePassword
            End Get
            Set(ByVal value As String)
                Me.mEmployeeDevicePassword = value
            End Set
        End Property


        Public Property Location() As String
            Get
                ' As with the other DBNull-only getters, an empty location returns "" and an
                ' assigned Nothing returns Nothing.
                If IsDBNull(Me.mLocation) Then
                    Me.mLocation = ""
                End If
                Return Me.mLocation
            End Get
            Set(ByVal value As String)
                Me.mLocation = value
            End Set
        End Property
        ''' <summary>
        ''' The field has no initializer, so this can return Nothing until a value is set.
        ''' </summary>
        Public Property IsRecieveNotification() As String
            Get
                If IsDBNull(Me.mIsRecieveNotification) Then
                    ' Option Strict Off lets the Integer 0 be stored in the string field as "0".
                    Me.mIsRecieveNotification = 0
                End If
                ' Apart from that branch this returns the raw field. A new Employee gives Nothing,
                ' and any text set, such as "1" or "yes", comes back unchanged.
                Return Me.mIsRecieveNotification
            End Get
            Set(ByVal value As String)
                Me.mIsRecieveNotification = value
            End Set
        End Property

        Public Property Grade() As String
            Get
                If IsDBNull(Me.mGrade) Then
                    Me.mGrade = ""
                End If
                Return Me.mGrade
            End Get
            Set(ByVal value As String)
                Me.mGrade = value
            End Set
        End Property


        Public Property Team() As String
            Get
                If IsDBNull(Me.mTeam) Then
                    Me.mTeam = ""
                End If
                Return Me.mTeam
            End Get
            Set(ByVal value As String)
                Me.mTeam = value
            End Set
        End Property


        ''' <summary>
        ''' This is a pass-through property with no fallback in either direction. It reads "" when
        ''' never set and Nothing after Nothing is assigned, and the properties below that simply
        ''' return their field behave the same way.
        ''' </summary>
        Public Property CompanyAddress() As String
            Get
                Return Me.mCompanyAddress
            End Get
            Set(ByVal value As String)
                Me.mCompanyAddress = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike most getters here, the fallback is returned without being stored.
        ''' </summary>
        Public Property EmployeeWorkPlace() As String
            Get
                If IsDBNull(Me.mEmployeeWorkPlace) Then
                    Return ""
                End If
                Return Me.mEmployeeWorkPlace
            End Get
            Set(ByVal value As String)
                Me.mEmployeeWorkPlace = value
            End Set
        End Property
        ''' <summary>
        ''' This mirrors EmployeeWorkPlace: the fallback is returned without touching the field.
        ''' </summary>
        Public Property EmployeeExtensionNo() As String
            Get
                If IsDBNull(Me.mEmployeeExtensionNo) Then
                    Return ""
                End If
                Return Me.mEmployeeExtensionNo
            End Get
            Set(ByVal value As String)
                Me.mEmployeeExtensionNo = value
            End Set
        End Property

        Public Property FatherName() As String
            Get
                Return mFatherName
            End Get
            Set(ByVal Value As String)
                mFatherName = Value
            End Set
        End Property

        Public Property MotherName() As String
            Get
                Return mMotherName
            End Get
            Set(ByVal Value As String)
                mMotherName = Value
            End Set
        End Property

        Public Property ResidentialAddress() As String
            Get
                Return mResidentialAddress
            End Get
            Set(ByVal Value As String)
                mResidentialAddress = Value
            End Set
        End Property

        Public Property PermanentAddress() As String
            Get
                Return mPermanentAddress
            End Get
            Set(ByVal Value As String)
                mPermanentAddress = Value
            End Set
        End Property

        ''' <summary>
        ''' The number is kept as text, so leading zeros and symbols such as + survive. Nothing
        ''' checks its length.
        ''' </summary>
        Public Property ContactNo() As String
            Get
                Return mContactNo
            End Get
            Set(ByVal Value As String)
                mContactNo = Value
            End Set
        End Property

        ''' <summary>
        ''' There is no format check, so any text, including text without an @, is stored as given.
        ''' </summary>
        Public Property Email() As String
            Get
                Return mEmail
            End Get
            Set(ByVal Value As String)
                mEmail = Value
            End Set
        End Property

        Public Property PlaceOfBirth() As String
            Get
                Return mPlaceOfBirth
            End Get
            Set(ByVal Value As String)
                mPlaceOfBirth = Value
            End Set
        End Property

        Public Property Nomenee2() As String
            Get
                Return mNomenee2
            End Get
            Set(ByVal Value As String)
                mNomenee2 = Value
            End Set
        End Property

        Public Property Nomenee1() As String
            Get
                Return mNomenee1
            End Get
            Set(ByVal Value As String)
                mNomenee1 = Value
            End Set
        End Property

        Public Property CompanySName() As String
            Get
                Return mCompanySName
            End Get
            Set(ByVal Value As String)
                mCompanySName = Value
            End Set
        End Property


        Public Property StringCode() As String
            Get
                Return mStringCode
            End Get
            Set(ByVal Value As String)
                mStringCode = Value
            End Set
        End Property

        Public Property NumericCode() As String
            Get
                Return mNumericCode
            End Get
            Set(ByVal Value As String)
                mNumericCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Any text is accepted, since no fixed set of codes is enforced here.
        ''' </summary>
        Public Property Gender() As String
            Get
                Return mGender
            End Get
            Set(ByVal Value As String)
                mGender = Value
            End Set
        End Property

        Public Property CategorySName() As String
            Get
                Return mCategorySName
            End Get
            Set(ByVal Value As String)
                mCategorySName = Value
            End Set
        End Property

        Public Property DepartmentSName() As String
            Get
                Return mDepartmentSName
            End Get
            Set(ByVal Value As String)
                mDepartmentSName = Value
            End Set
        End Property

        ''' <summary>
        ''' Any Integer can be assigned, including 0 or negative values. The class does not treat
        ''' any id value specially.
        ''' </summary>
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal Value As Integer)
                mEmployeeId = Value
            End Set
        End Property
        ''' <summary>
        ''' Returns 0, the Integer default, when never set.
        ''' </summary>
        Public Property HolidayGroup() As Integer
            Get
                If IsDBNull(Me.mHolidayGroup) Then
                    Me.mHolidayGroup = -1
                End If
                Return Me.mHolidayGroup
            End Get
            Set(ByVal value As Integer)
                Me.mHolidayGroup = value
            End Set
        End Property

        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal Value As String)
                mEmployeeName = Value
            End Set
        End Property

        Public Property EmployementType() As String
            Get
                Return mEmployementType
            End Get
            Set(ByVal Value As String)
                mEmployementType = Value
            End Set
        End Property


        Public Property EmployeeCode() As String
            Get
                Return mEmployeeCode
            End Get
            Set(ByVal Value As String)
                mEmployeeCode = Value
            End Set
        End Property

        Public Property DepartmentId() As Integer
            Get
                Return mDepartmentId
            End Get
            Set(ByVal Value As Integer)
                mDepartmentId = Value
            End Set
        End Property

        Public Property GeofenceId() As Integer
            Get
                Return mGeofenceId
            End Get
            Set(ByVal Value As Integer)
                mGeofenceId = Value
            End Set
        End Property

        Public Property CompanyId() As Integer
            Get
                Return mCompanyId
            End Get
            Set(ByVal Value As Integer)
                mCompanyId = Value
            End Set
        End Property

        Public Property Designation() As String
            Get
                Return mDesignation
            End Get
            Set(ByVal Value As String)
                mDesignation = Value
            End Set
        End Property

        Public Property CategoryId() As Integer
            Get
                Return mCategoryId
            End Get
            Set(ByVal Value As Integer)
                mCategoryId = Value
            End Set
        End Property

        ''' <summary>
        ''' An unset Date is 0001-01-01. Any value on that day, whatever its time, reads back as
        ''' 1900-01-01, which is stored in the field. The string is turned into a Date implicitly,
        ''' which Option Strict Off allows.
        ''' </summary>
        Public Property DOJ() As Date
            Get
                If Me.mDOJ.ToString("yyyy-MM-dd") = "0001-01-01" Then
                    ' The text is converted to a Date at this assignment, so the stored value has
                    ' a zero time of day.
                    mDOJ = "1900-01-01"
                End If
                ' After the replacement the field holds 1900-01-01, so later reads skip the branch
                ' and return the same value until the setter overwrites it.
                Return Me.mDOJ
            End Get
            Set(ByVal Value As Date)
                mDOJ = Value
            End Set
        End Property
        ''' <summary>
        ''' An unset DOR reads as 3000-01-01, a date later than any real one. DOJ, DOC and DOB fall
        ''' back to 1900-01-01 instead.
        ''' </summary>
        Public Property DOR() As Date
            Get
                If Me.mDOR.ToString("yyyy-MM-dd") = "0001-01-01" Then
                    ' Once read, the field itself holds 3000-01-01, so an unset DOR can no longer
                    ' be told apart from one explicitly set to 3000-01-01.
                    mDOR = "3000-01-01"
                End If
                Return Me.mDOR
            End Get
            Set(ByVal Value As Date)
                mDOR = Value
            End Set
        End Property
        ''' <summary>
        ''' Same 1900-01-01 fallback as DOJ, stored on first read.
        ''' </summary>
        Public Property DOC() As Date
            Get
                ' As with DOR, after the first read an unset DOC cannot be told apart from one
                ' explicitly set to 1900-01-01.
                If Me.mDOC.ToString("yyyy-MM-dd") = "0001-01-01" Then
                    mDOC = "1900-01-01"
                End If
                Return Me.mDOC
            End Get
            Set(ByVal Value As Date)
                mDOC = Value
            End Set
        End Property

        ''' <summary>
        ''' Same 1900-01-01 fallback as DOJ, stored on first read.
        ''' </summary>
        Public Property DOB() As Date
            Get
                ' A birth date on 0001-01-01 can never be read back, because it always comes out
                ' as 1900-01-01.
                If Me.mDOB.ToString("yyyy-MM-dd") = "0001-01-01" Then
                    mDOB = "1900-01-01"
                End If
                Return Me.mDOB
            End Get
            Set(ByVal Value As Date)
                mDOB = Value
            End Set
        End Property
        ''' <summary>
        ''' Status is text and RecordStatus is a separate Integer; neither is derived from the
        ''' other.
        ''' </summary>
        Public Property Status() As String
            Get
                Return mStatus
            End Get
            Set(ByVal Value As String)
                mStatus = Value
            End Set
        End Property


        ''' <summary>
        ''' The device code is free text. The device password and device group are held in their own
        ''' fields.
        ''' </summary>
        Public Property DeviceCode() As String
            Get
                Return mDeviceCode
            End Get
            Set(ByVal Value As String)
                mDeviceCode = Value
            End Set
        End Property


        Public Property EmployeeRFIDNumber() As String
            Get
                ' This uses the same DBNull-only fallback as ShiftRosterMasterName, so an empty or
                ' Nothing RFID number is returned as it is.
                If IsDBNull(Me.mEmployeeRFIDNumber) Then
                    Me.mEmployeeRFIDNumber = ""
                End If
                Return Me.mEmployeeRFIDNumber
            End Get
            Set(ByVal Value As String)
                mEmployeeRFIDNumber = Value
            End Set
        End Property

        Public Property BloodGroup() As String
            Get
                If IsDBNull(Me.mBloodGroup) Then
                    Me.mBloodGroup = ""
                End If
                Return Me.mBloodGroup
            End Get
            Set(ByVal Value As String)
                Me.mBloodGroup = Value
            End Set
        End Property


        Public Property Remarks() As String
            Get
                Return mRemarks
            End Get
            Set(ByVal Value As String)
                mRemarks = Value
            End Set
        End Property

        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal Value As Integer)
                mRecordStatus = Value
            End Set
        End Property

        Public Property ShiftGroupId() As Integer
            Get
                If IsDBNull(Me.mShiftGroupId) Then
                    mShiftGroupId = 0
                End If
                ' An unset shift group reads as 0, the Integer default.
                Return mShiftGroupId
            End Get
            Set(ByVal Value As Integer)
                mShiftGroupId = Value
            End Set
        End Property

        Public Property ShiftGroupSName() As String
            Get
                If IsDBNull(Me.mShiftGroupSName) Then
                    mHolidayGroup = 0
                End If
                ' The stored name is returned unchanged, "" on a new Employee. ShiftGroupId is not
                ' consulted.
                Return mShiftGroupSName
            End Get
            Set(ByVal Value As String)
                mShiftGroupSName = Value
            End Set
        End Property

        ''' <summary>
        ''' This is backed by mLgoinName, and any text, including "", is stored without checks.
        ''' </summary>
        Public Property LoginName() As String
            Get
                Return mLgoinName
            End Get
            Set(ByVal Value As String)
                mLgoinName = Value
            End Set
        End Property

        ''' <summary>
        ''' The password is returned exactly as stored; this class neither compares nor transforms
        ''' it.
        ''' </summary>
        Public Property LoginPassword() As String
            Get
                Return mPassword
            End Get
            Set(ByVal Value As String)
                mPassword = Value
            End Set
        End Property

        Public Property LastModifiedBy() As String
            Get
                Return mLastModifiedBy
            End Get
            Set(ByVal Value As String)
                mLastModifiedBy = Value
            End Set
        End Property
        ''' <summary>
        ''' This is a plain text holder that reads "" until set.
        ''' </summary>
        Public Property C1() As String
            Get
                Return mC1
            End Get
            Set(ByVal Value As String)
                mC1 = Value
            End Set
        End Property

        ''' <summary>
        ''' The number is stored as text with no length or digit check. The public RegAadhaar field
        ''' is separate and is not kept in step with this one.
        ''' </summary>
        Public Property AadhaarNumber() As String
            Get
                Return mAadhaarNumber
            End Get
            Set(ByVal Value As String)
                mAadhaarNumber = Value
            End Set
        End Property
        ''' <summary>
        ''' Returns the stored list itself, and that list is Nothing until assigned. Callers must
        ''' check before adding to it.
        ''' </summary>
        Public Property EmployeeDepartmentList() As ArrayList
            Get
                Return Me.mEmployeeDepartmentList
            End Get
            Set(ByVal value As ArrayList)
                ' The caller's ArrayList reference is kept, so items the caller later adds to that
                ' list also appear through this property.
                Me.mEmployeeDepartmentList = value
            End Set
        End Property
        ''' <summary>
        ''' A null or empty privilege is stored as "0" and returned as "0".
        ''' </summary>
        Public Property Privilege() As String
            Get
                ' For example, after Privilege = "" the next read stores and returns "0", while a
                ' value such as "2" passes through unchanged.
                If String.IsNullOrEmpty(mPrivilege) Then
                    mPrivilege = "0"
                End If
                Return Me.mPrivilege
            End Get
            Set(ByVal value As String)
                Me.mPrivilege = value
            End Set
        End Property


        ''' <summary>
        ''' No initializer, so CompanyLogo returns Nothing until set.
        ''' </summary>
        Private mcompanyLogo As String

        Public Property CompanyLogo() As String
            Get
                Return mcompanyLogo
            End Get

            Set(ByVal Value As String)

                Me.mcompanyLogo = Value

            End Set
        End Property

        ''' <summary>
        ''' Returns the stored array itself, not a copy. Changing the result changes this employee's
        ''' picture, and the same holds for the other photo properties.
        ''' </summary>
        Public Property EmployeePic() As Byte()
            Get
                Return mEmployeePic
            End Get
            Set(ByVal Value As Byte())
                ' The caller's array reference is stored, so later changes the caller makes to
                ' that array show through this property.
                mEmployeePic = Value
            End Set
        End Property

        Public Property EmployeeAadhaarPhoto() As Byte()
            Get
                Return mEmployeeAadhaarPhoto
            End Get
            Set(ByVal Value As Byte())
                mEmployeeAadhaarPhoto = Value
            End Set
        End Property

        Public Property EmployeeIDCardPhoto() As Byte()
            Get
                Return mEmployeeIDCardPhoto
            End Get
            Set(ByVal Value As Byte())
                mEmployeeIDCardPhoto = Value
            End Set
        End Property
        ''' <summary>
        ''' This picture is separate from EmployeePic. Setting one picture never fills another, and
        ''' each stays Nothing until assigned.
        ''' </summary>
        Public Property EmployeeEnrolledDevicePic() As Byte()
            Get
                Return mEmployeeEnrolledDevicePic
            End Get
            Set(ByVal Value As Byte())
                mEmployeeEnrolledDevicePic = Value
            End Set
        End Property
        Public Property LoginNewPassword() As String
            Get
                Return mNewPassword
            End Get
            Set(ByVal Value As String)
                mNewPassword = Value
            End Set
        End Property
        ''' <summary>
        ''' Stored as a string but exposed as an Integer. The backing string starts empty, and CInt
        ''' on an empty string throws InvalidCastException, so this must be set before it is read.
        ''' For example, setting 1 stores "1" and reads back 1.
        ''' </summary>
        Public Property MigrateToOtherCryptography() As Integer
            Get
                ' Apart from the initial "", the field only ever holds text written by the setter
                ' below. Once set, this conversion succeeds; a stored "1" gives 1.
                Return CInt(mMigrateToOtherCryptography)
            End Get
            Set(ByVal Value As Integer)
                ' CStr(-7) stores "-7", which CInt turns back into -7, so every Integer
                ' round-trips.
                mMigrateToOtherCryptography = CStr(Value)
            End Set
        End Property

        ''' <summary>
        ''' Marital status is free text, like the other personal details that follow; none of them
        ''' has a fallback or a check.
        ''' </summary>
        Public Property MaritalStatus() As String
            Get
                Return mMaritalStatus
            End Get
            Set(ByVal Value As String)
                mMaritalStatus = Value
            End Set
        End Property

        Public Property Nationality() As String
            Get
                Return mNationality
            End Get
            Set(ByVal Value As String)
                mNationality = Value
            End Set
        End Property

        Public Property PassportNumber() As String
            Get
                Return mPassportNumber
            End Get
            Set(ByVal Value As String)
                mPassportNumber = Value
            End Set
        End Property

        Public Property OverallExperience() As String
            Get
                Return mOverallExperience
            End Get
            Set(ByVal Value As String)
                mOverallExperience = Value
            End Set
        End Property

        Public Property Qualifications() As String
            Get
                Return mQualifications
            End Get
            Set(ByVal Value As String)
                mQualifications = Value
            End Set
        End Property

        Public Property ReferenceDetail() As String
            Get
                Return mReferenceDetail
            End Get
            Set(ByVal Value As String)
                mReferenceDetail = Value
            End Set
        End Property
        Public Property EmergencyContact() As String
            Get
                Return mEmergencyContact
            End Get
            Set(ByVal Value As String)
                mEmergencyContact = Value
            End Set
        End Property

        ''' <summary>
        ''' SubDepartment and Division are free text and are not tied to DepartmentId or
        ''' DepartmentSName.
        ''' </summary>
        Public Property SubDepartment() As String
            Get
                Return mSubDepartment
            End Get
            Set(ByVal Value As String)
                mSubDepartment = Value
            End Set
        End Property
        Public Property Division() As String
            Get
                Return mDivision
            End Get
            Set(ByVal Value As String)
                mDivision = Value
            End Set
        End Property
        ''' <summary>
        ''' A new Employee reads "0" here. Any text can be assigned, including "", and it is
        ''' returned unchanged.
        ''' </summary>
        Public Property VerificationType() As String
            Get
                Return mVerificationType
            End Get
            Set(ByVal Value As String)
                mVerificationType = Value
            End Set
        End Property

    End Class
End Namespace
