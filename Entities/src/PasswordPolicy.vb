''' <summary>
''' Carries password rule settings as six plain read/write properties: two strings, two integers and
''' two booleans, each passing straight through to a private field. Nothing here applies or checks
''' the rules. Until set, the strings hold Nothing, the integers zero and the booleans False.
''' </summary>
Public Class PasswordPolicy

    ''' <summary>
    ''' The pattern is stored exactly as given; nothing here compiles or tests it, so an invalid
    ''' pattern only surfaces wherever it is used.
    ''' </summary>
    Public Property ValidationRegularExpression() As String
        Get
            Return strValidationRegularExpression
        End Get
        Set(ByVal value As String)
            strValidationRegularExpression = value
        End Set
    End Property
    Private strValidationRegularExpression As String

    Public Property ValidationDescription() As String
        Get
            Return strValidationDescription
        End Get
        Set(ByVal value As String)
            strValidationDescription = value
        End Set
    End Property
    Private strValidationDescription As String

    Public Property PasswordHistory() As Integer
        Get
            Return iPasswordHistory
        End Get
        Set(ByVal value As Integer)
            iPasswordHistory = value
        End Set
    End Property
    Private iPasswordHistory As Integer

    Public Property ForceChangePasswordAfterFirstLogin() As Boolean
        Get
            Return blnForcePasswordAfterFirstLogin

        End Get
        Set(ByVal value As Boolean)
            blnForcePasswordAfterFirstLogin = value
        End Set
    End Property
    ''' <summary>
    ''' The field name drops the word Change that the property name carries.
    ''' </summary>
    Private blnForcePasswordAfterFirstLogin As Boolean

    ''' <summary>
    ''' No range is enforced here, so zero or negative values are kept as set.
    ''' </summary>
    Public Property PasswordChangeDays() As Integer
        Get
            Return iPasswordChangeDays

        End Get
        Set(ByVal value As Integer)
            iPasswordChangeDays = value
        End Set
    End Property
    Private iPasswordChangeDays As Integer

    Public Property StrongPassword() As Boolean
        Get
            Return blnStrongPassword

        End Get
        Set(ByVal value As Boolean)
            blnStrongPassword = value
        End Set
    End Property
    Private blnStrongPassword As Boolean

End Class
