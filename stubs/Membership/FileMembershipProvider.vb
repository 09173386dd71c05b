' Stand-in for the site's membership store (SqlMembershipProvider needs SQL Server's membership schema):
' a MembershipProvider whose users live in the tab-separated file named by its usersFile setting, one a line:
' name, password, email, comment, approved, locked out, created, password last changed.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Linq
Imports System.Web.Hosting
Imports System.Web.Security

Public Class FileMembershipProvider
    Inherits MembershipProvider

    Private usersFile As String
    Private ReadOnly gate As New Object()

    Public Overrides Sub Initialize(name As String, config As NameValueCollection)
        usersFile = HostingEnvironment.MapPath(config("usersFile"))
        config.Remove("usersFile")
        MyBase.Initialize(name, config)
    End Sub

    Private Function Load() As List(Of String())
        Return File.ReadAllLines(usersFile).Where(Function(line) line <> "").Select(Function(line) line.Split(ControlChars.Tab)).ToList()
    End Function

    Private Shared Function Find(users As List(Of String()), name As String) As String()
        Return users.FirstOrDefault(Function(u) String.Equals(u(0), name, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function ToUser(u As String()) As MembershipUser
        Return New MembershipUser(Name, u(0), u(0), u(2), "", u(3), CBool(u(4)), CBool(u(5)), Date.Parse(u(6)), Date.MinValue, Date.MinValue, Date.Parse(u(7)), Date.MinValue)
    End Function

    ''' <summary>
    ''' This checks only the stored password and the approved and locked-out flags, and it never
    ''' counts failed attempts. SqlMembershipProvider, by contrast, locks a user out after
    ''' MaxInvalidPasswordAttempts failures within PasswordAttemptWindow.
    ''' </summary>
    Public Overrides Function ValidateUser(username As String, password As String) As Boolean
        SyncLock gate
            Dim u = Find(Load(), username)
            Return u IsNot Nothing AndAlso u(1) = password AndAlso CBool(u(4)) AndAlso Not CBool(u(5))
        End SyncLock
    End Function

    ''' <summary>
    ''' userIsOnline is ignored in this stub, while SqlMembershipProvider updates the user's last
    ''' activity date when it is true.
    ''' </summary>
    Public Overrides Function GetUser(username As String, userIsOnline As Boolean) As MembershipUser
        SyncLock gate
            Dim u = Find(Load(), username)
            Return If(u Is Nothing, Nothing, ToUser(u))
        End SyncLock
    End Function

    Public Overrides Sub UpdateUser(user As MembershipUser)
        SyncLock gate
            Dim users = Load()
            Dim u = Find(users, user.UserName)
            u(2) = user.Email
            u(3) = user.Comment
            u(4) = user.IsApproved.ToString()
            File.WriteAllLines(usersFile, users.Select(Function(x) String.Join(ControlChars.Tab, x)))
        End SyncLock
    End Sub

    ''' <summary>
    ''' The password is stored without any check against MinRequiredPasswordLength, whereas
    ''' SqlMembershipProvider rejects a short one with MembershipCreateStatus.InvalidPassword.
    ''' </summary>
    Public Overrides Function CreateUser(username As String, password As String, email As String, passwordQuestion As String, passwordAnswer As String,
                                         isApproved As Boolean, providerUserKey As Object, ByRef status As MembershipCreateStatus) As MembershipUser
        SyncLock gate
            If Find(Load(), username) IsNot Nothing Then
                status = MembershipCreateStatus.DuplicateUserName
                Return Nothing
            End If
            Dim u = {username, password, email, "", isApproved.ToString(), "False", Now.ToString("s"), Now.ToString("s")}
            File.AppendAllLines(usersFile, {String.Join(ControlChars.Tab, u)})
            status = MembershipCreateStatus.Success
            Return ToUser(u)
        End SyncLock
    End Function

    Public Overrides Property ApplicationName As String = "/"
    Public Overrides ReadOnly Property EnablePasswordRetrieval As Boolean = False
    Public Overrides ReadOnly Property EnablePasswordReset As Boolean = False
    Public Overrides ReadOnly Property RequiresQuestionAndAnswer As Boolean = False
    Public Overrides ReadOnly Property RequiresUniqueEmail As Boolean = False
    Public Overrides ReadOnly Property MaxInvalidPasswordAttempts As Integer = 5
    Public Overrides ReadOnly Property PasswordAttemptWindow As Integer = 10
    Public Overrides ReadOnly Property PasswordFormat As MembershipPasswordFormat = MembershipPasswordFormat.Clear
    Public Overrides ReadOnly Property MinRequiredPasswordLength As Integer = 6
    Public Overrides ReadOnly Property MinRequiredNonAlphanumericCharacters As Integer = 0
    Public Overrides ReadOnly Property PasswordStrengthRegularExpression As String = ""

    ''' <summary>
    ''' This throws, while SqlMembershipProvider changes the password once the old one validates.
    ''' </summary>
    Public Overrides Function ChangePassword(username As String, oldPassword As String, newPassword As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ChangePasswordQuestionAndAnswer(username As String, password As String, newPasswordQuestion As String, newPasswordAnswer As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetPassword(username As String, answer As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ResetPassword(username As String, answer As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function UnlockUser(userName As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetUser(providerUserKey As Object, userIsOnline As Boolean) As MembershipUser
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetUserNameByEmail(email As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function DeleteUser(username As String, deleteAllRelatedData As Boolean) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetAllUsers(pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetNumberOfUsersOnline() As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersByName(usernameToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersByEmail(emailToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function

End Class
