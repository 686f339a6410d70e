' Holds one employee's payslip figures: identifiers, a freeze flag, the payslip date, earning and
' deduction components, attendance and overtime counts, totals, leave sanction and consumption
' counts, and loan and advance balances. Private-field properties and public fields sit side by
' side, and neither kind computes anything, so totals and net salary hold only what a caller
' assigns. Money and day figures are strings, while leave counts and balances are Doubles, so any
' arithmetic across them needs parsing first.
Namespace Data.Master

''' <summary>
''' Unlike ParallelAttLogExportDetails, this class has no Serializable attribute, so BinaryFormatter
''' rejects instances of it.
''' </summary>
Public Class PaySlip
    ''' <summary>
    ''' String fields have no initialiser, so their properties return Nothing until they are set;
    ''' the Integer ids start at 0 and IsFreezed starts at False.
    ''' </summary>
    Private mPaySlipRecordId As Integer
    Private mEmployeeId As Integer
    Private mEmployee As String
    ''' <summary>
    ''' Only a stored flag: no setter checks it, so a payslip marked as frozen can still be changed
    ''' through this class.
    ''' </summary>
    Private mIsFreezed As Boolean
    Private mPaySlipDate As String
    Private mBasic As String
    Private mHRA As String
    Private mDA As String
    Private mConveyance As String
    Private mPF As String
    Private mTDS As String
    Private mPT As String
    Private mESIC As String
    Private mAbsentDays As String
    Private mLWOPDays As String
    Private mOTHours As String
    Private mOTPerHour As String
    Private mLOPPerDay As String
    Private mTotalOT As String
    Private mTotalLOP As String
    Private mESICEmployerContribution As String
    Private mPFEmployerContribution As String

    ''' <summary>
    ''' These are public fields, not properties, so code that finds members through properties, such
    ''' as data binding or PropertyInfo reflection, does not see them, while the property-backed
    ''' members do appear.
    ''' </summary>
    Public LOPDays As String
    Public TotalEarnings As String
    Public TotalDeductions As String
    ''' <summary>
    ''' NetSalary and NetsalaryinWords are independent strings. Nothing derives NetSalary from
    ''' TotalEarnings minus TotalDeductions, or ties the words to the figure.
    ''' </summary>
    Public NetSalary As String
    Public NetsalaryinWords As String
    Public DaysWorked As String
    Public LeaveRecords As String
    Public WeeklyOff As String
    Public Holiday As String
    Public OTDays As String
    ''' <summary>
    ''' Double allows fractional counts such as 1.5 sanctioned and 0.5 consumed; a remaining balance
    ''' is not derived here.
    ''' </summary>
    Public PLSanctionCount As Double
    Public CLSanctionCount As Double
    Public SLSanctionCount As Double
    Public OtherLeaveSanctionCount As Double
    Public PLConsumedCount As Double
    Public CLConsumedCount As Double
    Public SLConsumedCount As Double
    Public OtherLeaveConsumedCount As Double
    Public LoanBalance As Double
    Public AdvanceBalance As Double

    Public Property PaySlipRecordId() As Integer
        Get
            Return mPaySlipRecordId
        End Get
        Set(ByVal value As Integer)
            mPaySlipRecordId = value
        End Set
    End Property
    Public Property EmployeeId() As Integer
        Get
            Return mEmployeeId
        End Get
        Set(ByVal value As Integer)
            mEmployeeId = value
        End Set
    End Property
    Public Property Employee() As String
        Get
            Return mEmployee
        End Get
        Set(ByVal value As String)
            mEmployee = value
        End Set
    End Property
    Public Property IsFreezed() As Boolean
        Get
            Return mIsFreezed
        End Get
        Set(ByVal value As Boolean)
            mIsFreezed = value
        End Set
    End Property
    Public Property PaySlipDate() As String
        Get
            Return mPaySlipDate
        End Get
        Set(ByVal value As String)
            mPaySlipDate = value
        End Set
    End Property
    ''' <summary>
    ''' Earnings and deductions are strings, so "12000.50" is returned exactly as given. Summing
    ''' Basic, HRA, DA and Conveyance needs each value parsed first, and Double.Parse throws on
    ''' Nothing or "".
    ''' </summary>
    Public Property Basic() As String
        Get
            Return mBasic
        End Get
        Set(ByVal value As String)
            mBasic = value
        End Set
    End Property
    Public Property HRA() As String
        Get
            Return mHRA
        End Get
        Set(ByVal value As String)
            mHRA = value
        End Set
    End Property
    Public Property DA() As String
        Get
            Return mDA
        End Get
        Set(ByVal value As String)
            mDA = value
        End Set
    End Property
    Public Property Conveyance() As String
        Get
            Return mConveyance
        End Get
        Set(ByVal value As String)
            mConveyance = value
        End Set
    End Property
    Public Property PF() As String
        Get
            Return mPF
        End Get
        Set(ByVal value As String)
            mPF = value
        End Set
    End Property
    ''' <summary>
    ''' Employer contributions are stored apart from PF and ESIC, with no computed relation between
    ''' them.
    ''' </summary>
    Public Property PFEmployerContribution() As String
        Get
            Return mPFEmployerContribution
        End Get
        Set(ByVal value As String)
            mPFEmployerContribution = value
        End Set
    End Property
    Public Property ESICEmployerContribution() As String
        Get
            Return mESICEmployerContribution
        End Get
        Set(ByVal value As String)
            mESICEmployerContribution = value
        End Set
    End Property
    Public Property TDS() As String
        Get
            Return mTDS
        End Get
        Set(ByVal value As String)
            mTDS = value
        End Set
    End Property
    Public Property PT() As String
        Get
            Return mPT
        End Get
        Set(ByVal value As String)
            mPT = value
        End Set
    End Property
    Public Property ESIC() As String
        Get
            Return mESIC
        End Get
        Set(ByVal value As String)
            mESIC = value
        End Set
    End Property
    Public Property OTPerHour() As String
        Get
            Return mOTPerHour
        End Get
        Set(ByVal value As String)
            mOTPerHour = value
        End Set
    End Property
    Public Property AbsentDays() As String
        Get
            Return mAbsentDays
        End Get
        Set(ByVal value As String)
            mAbsentDays = value
        End Set
    End Property
    Public Property LWOPDays() As String
        Get
            Return mLWOPDays
        End Get
        Set(ByVal value As String)
            mLWOPDays = value
        End Set
    End Property
    Public Property OTHours() As String
        Get
            Return mOTHours
        End Get
        Set(ByVal value As String)
            mOTHours = value
        End Set
    End Property
    Public Property LOPPerDay() As String
        Get
            Return mLOPPerDay
        End Get
        Set(ByVal value As String)
            mLOPPerDay = value
        End Set
    End Property
    ''' <summary>
    ''' TotalOT is not computed from OTHours times OTPerHour: 4 hours at 150 shows 600 only if a
    ''' caller sets it. Likewise, TotalLOP is not derived from LOPDays and LOPPerDay.
    ''' </summary>
    Public Property TotalOT() As String
        Get
            Return mTotalOT
        End Get
        Set(ByVal value As String)
            mTotalOT = value
        End Set
    End Property
    Public Property TotalLOP() As String
        Get
            Return mTotalLOP
        End Get
        Set(ByVal value As String)
            mTotalLOP = value
        End Set
    End Property
End Class
End Namespace
