Imports System.Data.OleDb
Imports System.Text.RegularExpressions

Namespace Utilities
    ''' <summary>
    ''' Shared helpers of the managers: the saved DB settings, input checks and query refinement
    ''' for the database engine in use.
    ''' </summary>
    Public Class CommonFunctions

        ''' <summary>
        ''' Reads the settings that DatabaseConnection.Save*DBSettings wrote. sSource and
        ''' sPreviousPage name the calling page of a web host; the settings file is the same.
        ''' </summary>
        Public Shared Sub GetDBSettings(ByRef Provider As String, ByRef Server As String, ByRef DataSource As String, ByRef Authentication As String, ByRef IsPasswordProtected As Boolean, ByRef User As String, ByRef password As String, ByRef Port As String, ByRef Service As String, ByVal sSource As String, ByVal sPreviousPage As String)
            Dim strSettings() As String = Data.Common.DatabaseConnection.ReadDBSettings()
            Provider = If(strSettings(0) = "", "MS Access", strSettings(0))
            Server = strSettings(1)
            DataSource = strSettings(2)
            Authentication = strSettings(3)
            IsPasswordProtected = (strSettings(4).ToLower = "true" OrElse strSettings(4) = "1")
            User = strSettings(5)
            password = strSettings(6)
            Port = strSettings(7)
            Service = strSettings(8)
        End Sub

        ''' <summary>The OLE DB provider for SQL Server; the caller's default stays unless it is empty.</summary>
        Public Shared Sub GetSQLProviderType(ByRef SQLProviderType As String)
            If SQLProviderType = "" Then SQLProviderType = "sqloledb"
        End Sub

        ''' <summary>
        ''' Statements are written in the MS Access dialect; for SQL Server and Oracle the #date#
        ''' literals become the forms those engines read.
        ''' </summary>
        Public Shared Function RefineQueryForWeb(ByVal Query As String, ByVal objConnection As OleDbConnection) As String
            If Query Is Nothing OrElse objConnection Is Nothing Then Return Query
            Dim strProvider As String = objConnection.Provider
            If strProvider = "OraOLEDB.Oracle" Then
                Return Regex.Replace(Query, "#(\d{4}-\d{2}-\d{2}[^#]*)#", "TO_DATE('$1','YYYY-MM-DD HH24:MI:SS')")
            ElseIf strProvider.ToLower.StartsWith("sql") Then
                Return Regex.Replace(Query, "#(\d{4}-\d{2}-\d{2}[^#]*)#", "'$1'")
            End If
            Return Query
        End Function

        Public Shared Function ValidateNumeric(ByVal strValue As String) As Boolean
            Return strValue IsNot Nothing AndAlso IsNumeric(Trim(strValue))
        End Function

        Public Shared Function ValidateInteger(ByVal strValue As String) As Boolean
            Return strValue IsNot Nothing AndAlso Regex.IsMatch(Trim(strValue), "^\d+$")
        End Function

        ''' <summary>True when the text holds one of the characters the callers' message lists: [ ] ' ! @ % # + = - : ( ) / ,</summary>
        Public Shared Function CheckSpecialCharacters(ByVal strValue As String) As Boolean
            Return strValue IsNot Nothing AndAlso Regex.IsMatch(strValue, "[\[\]'!@%#+=\-:()/,]")
        End Function

        Public Shared Function IsValidEMailAddress(ByVal strEMail As String) As Boolean
            Return strEMail IsNot Nothing AndAlso Regex.IsMatch(strEMail, "^[\w.+-]+@[\w-]+(\.[\w-]+)+$")
        End Function

        Public Shared Function IsValidIPAddress(ByVal strIPAddress As String) As Boolean
            Dim objAddress As Net.IPAddress = Nothing
            Return strIPAddress IsNot Nothing AndAlso Regex.IsMatch(strIPAddress, "^\d{1,3}(\.\d{1,3}){3}$") AndAlso Net.IPAddress.TryParse(strIPAddress, objAddress)
        End Function

        ''' <summary>True when the text is a valid date or time.</summary>
        Public Shared Function ValidateTime(ByVal strValue As String) As Boolean
            Return IsDate(strValue)
        End Function

        ''' <summary>Writes the number with leading zeros to the given length.</summary>
        Public Shared Function PrefixZero(ByVal intValue As Integer, ByVal intLength As Integer) As String
            Return intValue.ToString().PadLeft(intLength, "0"c)
        End Function

        ''' <summary>Splits a code such as "EMP012" into its text ("EMP") and its number (12).</summary>
        Public Shared Sub BreakStringIntoStringandNumber(ByVal strCode As String, ByRef StringCode As String, ByRef NumericCode As String)
            Dim objMatch As Match = Regex.Match(If(strCode, ""), "^(.*?)(\d*)$")
            StringCode = objMatch.Groups(1).Value
            NumericCode = If(objMatch.Groups(2).Value = "", "0", objMatch.Groups(2).Value)
        End Sub
    End Class
End Namespace
