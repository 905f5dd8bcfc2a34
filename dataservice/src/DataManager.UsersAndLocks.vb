Imports System.Data
Imports System.Math
Imports OleDb
Imports Entities
Imports System.Web.Security
Imports Microsoft.VisualBasic


Partial Public Class DataManager

    ''' <summary>
    ''' Looks up one search term by integer id in search_terms_combined, using the shared connection
    ''' m_con and, when one is open, the shared transaction m_oTran. Only the first row is read,
    ''' trimmed and returned, and the result is "" when no row matches.
    ''' </summary>
    Public Shared Function GetFilterTerm(ByVal Index As Integer) As String
        Dim objCommand As New OleDbCommand
        objCommand.CommandText = "select searchterm from search_terms_combined where emarcid = " & Index
        Dim dr As OleDbDataReader
        Dim FilterTerm As String = ""

        ' A command must join the connection's pending transaction before it runs; this keeps the
        ' lookup inside the same unit of work as the caller's writes.
        If Not m_oTran Is Nothing Then
            objCommand.Transaction = m_oTran
        End If
        objCommand.Connection = m_con
        Try
            dr = objCommand.ExecuteReader
            If dr.Read Then
                FilterTerm = Trim(dr("SearchTerm"))
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' dr starts as Nothing, so this check skips Close when ExecuteReader itself threw; the
            ' command is disposed on every path.
            If Not dr Is Nothing Then dr.Close()
            objCommand.Dispose()
        End Try

        Return FilterTerm
    End Function

    ''' <summary>
    ''' Runs the same query against search_terms_combined as GetFilterTerm and returns the trimmed
    ''' first match, or "" when the id has no row.
    ''' </summary>
    Public Shared Function GetHistologyTerm(ByVal Index As Integer) As String
        Dim objCommand As New OleDbCommand
        objCommand.CommandText = "select searchterm from search_terms_combined where emarcid = " & Index
        Dim dr As OleDbDataReader
        Dim HistologyTerm As String = ""

        If Not m_oTran Is Nothing Then
            objCommand.Transaction = m_oTran
        End If
        objCommand.Connection = m_con
        Try
            dr = objCommand.ExecuteReader
            If dr.Read Then
                HistologyTerm = Trim(dr("SearchTerm"))
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
            objCommand.Dispose()
        End Try

        Return HistologyTerm
    End Function

    ''' <summary>
    ''' Same lookup pattern, but it reads from search_terms_sites, so site ids resolve against a
    ''' separate term list from the combined table.
    ''' </summary>
    Public Shared Function GetSiteTerm(ByVal Index As Integer) As String
        Dim objCommand As New OleDbCommand
        objCommand.CommandText = "select searchterm from search_terms_sites where emarcid = " & Index
        Dim dr As OleDbDataReader
        Dim SiteTerm As String = ""

        If Not m_oTran Is Nothing Then
            objCommand.Transaction = m_oTran
        End If
        objCommand.Connection = m_con
        Try
            dr = objCommand.ExecuteReader
            If dr.Read Then
                SiteTerm = Trim(dr("SearchTerm"))
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
            objCommand.Dispose()
        End Try

        Return SiteTerm
    End Function

    ''' <summary>
    ''' Reads the histology text for an id from skin_histology. Unlike the three lookups above, the
    ''' result has no "" default.
    ''' </summary>
    Public Shared Function GetNonreportableTerm(ByVal Index As Integer) As String
        Dim objCommand As New OleDbCommand
        objCommand.CommandText = "select histology from skin_histology where id = " & Index
        Dim dr As OleDbDataReader
        Dim NonreportableTerm As String

        If Not m_oTran Is Nothing Then
            objCommand.Transaction = m_oTran
        End If
        objCommand.Connection = m_con
        Try
            dr = objCommand.ExecuteReader
            ' The value is returned from inside the Try; the Finally block still closes the reader
            ' and disposes the command first. When no row matches, the function reaches End
            ' Function without a Return and yields Nothing.
            If dr.Read Then
                NonreportableTerm = Trim(dr("histology"))
                Return NonreportableTerm
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
            objCommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Counts occurrences of Search in Value, overlapping ones included, because each new search
    ''' starts one character after the previous hit rather than after its end. For example, "aaa"
    ''' searched for "aa" finds index 0, then index 1, then -1, so the result is 2.
    ''' </summary>
    Private Shared Function GetSubstringCount(ByVal Value As String, ByVal Search As String) As Integer
        Dim Index As Integer
        Dim Counter As Integer

        Index = Value.IndexOf(Search)
        Do While Index >= 0
            Counter = Counter + 1
            Index = Value.IndexOf(Search, Index + 1)
        Loop

        Return Counter

    End Function

    ''' <summary>
    ''' Pulls the double-quoted pieces out of a string, in order. Text outside the quotes is
    ''' ignored, and a quote that is directly followed by another quote neither opens nor closes a
    ''' piece. Tracing "a" "b" gives the array {"a", "b", Nothing}.
    ''' </summary>
    Private Shared Function GetParameters(ByVal Parameter As String) As String()
        Dim Parameters() As String
        Dim IsinQuotes As Boolean
        Dim chrr As Char
        Dim counter As Integer
        Dim BeginLoc As Integer = -1
        Dim EndLoc As Integer = -1
        Dim NewParameter As String
        Dim Count As Integer = 0

        Parameter = Trim(Parameter)
        ' The array starts as the whole trimmed input. An empty input skips the loop and comes
        ' back as {""}. Otherwise element 0 is overwritten by the first extracted piece.
        ReDim Preserve Parameters(0)
        Parameters(0) = Parameter

        For counter = 0 To Parameter.Length - 1
            chrr = Parameter.Substring(counter, 1)
            ' Reaching the last character ends parsing. Handling it here before any look-ahead
            ' keeps Substring(counter + 1, 1) from reading past the end. Each ReDim Preserve to
            ' upper bound Count leaves one extra trailing slot that stays Nothing.
            If counter = Parameter.Length - 1 Then
                If BeginLoc >= 0 And EndLoc >= 0 Then
                    NewParameter = Parameter.Substring(BeginLoc, EndLoc - BeginLoc + 1)
                    Count = Count + 1
                    ReDim Preserve Parameters(Count)
                    Parameters(Count - 1) = NewParameter
                Else
                    If (BeginLoc > 0) Then
                        ' This branch covers an opening quote without a closing one before the
                        ' last character. It takes from just after the quote up to, but excluding,
                        ' the final character. In "a" "b" this is Substring(5, 7 - 5 - 1) = "b".
                        NewParameter = Parameter.Substring(BeginLoc, Parameter.Length - BeginLoc - 1)
                        Count = Count + 1
                        ReDim Preserve Parameters(Count)
                        Parameters(Count - 1) = NewParameter
                    Else
                        Count = Count + 1
                        NewParameter = ""
                        ReDim Preserve Parameters(Count)
                        Parameters(Count - 1) = NewParameter
                    End If
                End If
                Return Parameters
            End If

            ' An opening quote moves counter onto the first character inside the quotes. Because
            ' the For loop then increments counter again, that first character is never tested as
            ' a closing quote.
            If (IsinQuotes = False And chrr = """" And Not Parameter.Substring(counter + 1, 1) = """") Then
                IsinQuotes = True
                counter = counter + 1
                If counter < Parameter.Length Then
                    chrr = Parameter.Substring(counter, 1)
                    BeginLoc = counter
                End If
            End If

            ' The skip above may have landed on the last character, so the end-of-string handling
            ' is repeated before the closing-quote test looks one character ahead.
            If counter = Parameter.Length - 1 Then
                If BeginLoc >= 0 And EndLoc >= 0 Then
                    NewParameter = Parameter.Substring(BeginLoc, EndLoc - BeginLoc + 1)
                    Count = Count + 1
                    ReDim Preserve Parameters(Count)
                    Parameters(Count - 1) = NewParameter
                Else
                    NewParameter = ""
                    Count = Count + 1
                    ReDim Preserve Parameters(Count)
                    Parameters(Count - 1) = NewParameter
                End If
                Return Parameters
            End If

            ' A closing quote sets EndLoc to the character just before it. In "a" "b" the quote at
            ' index 2 gives EndLoc = 1, and the block below then extracts Substring(1, 1) = "a".
            If IsinQuotes = True And chrr = """" And Not Parameter.Substring(counter + 1, 1) = """" Then
                IsinQuotes = False
                EndLoc = counter - 1
            End If

            If BeginLoc >= 0 And EndLoc >= 0 Then
                NewParameter = Parameter.Substring(BeginLoc, EndLoc - BeginLoc + 1)
                Count = Count + 1
                ReDim Preserve Parameters(Count)
                Parameters(Count - 1) = NewParameter
                ' The markers and quote state are reset so the next opening quote starts a fresh
                ' piece.
                BeginLoc = -1
                EndLoc = -1
                IsinQuotes = False
            End If
        Next
        Return Parameters
    End Function

    ''' <summary>
    ''' Returns every row of reasonnonreportable for callers to show as a list of choices. The
    ''' adapter's Fill opens and closes m_con itself if the connection is not already open.
    ''' </summary>
    Public Function GetNonreportableReasons() As DataTable
        Dim SelectCommand As New OleDbCommand
        SelectCommand.CommandText = "select * from reasonnonreportable"
        SelectCommand.Connection = m_con
        Dim objDataAdapter As New OleDbDataAdapter(SelectCommand)
        Dim objDataTable As New DataTable
        objDataAdapter.Fill(objDataTable)
        objDataAdapter.Dispose()
        SelectCommand.Dispose()

        Return objDataTable
    End Function

    ''' <summary>
    ''' Stores Reason in the notes column of one message. It then adds Reason to the
    ''' reasonnonreportable list only when that exact text is not already there.
    ''' </summary>
    Public Sub AddNonreportableReason(ByVal Reason As String, ByVal MSGID As Integer)
        Dim UpdateCommand As New OleDbCommand

        UpdateCommand.Connection = m_con
        UpdateCommand.CommandText = "update hl7messages set notes = ? where msgid = " & MSGID
        ' This single positional parameter is never cleared. The count query and the insert below
        ' reuse it, so all three statements bind the same Reason value.
        UpdateCommand.Parameters.AddWithValue("?", If(Reason, ""))
        UpdateCommand.ExecuteNonQuery()

        UpdateCommand.CommandText = "select count(*) from reasonnonreportable where reason = ?"
        ' An existing identical reason ends the method here, so the list holds no duplicates added
        ' through this path. The message's notes were already updated above.
        If UpdateCommand.ExecuteScalar() > 0 Then
            UpdateCommand.Dispose()
            Exit Sub
        End If
        UpdateCommand.CommandText = "insert into reasonnonreportable values (?)"
        UpdateCommand.ExecuteNonQuery()
        UpdateCommand.Dispose()
    End Sub

    ''' <summary>
    ''' Verifies a password in two queries. The first fetches the user's stored salt. The second
    ''' counts rows where both the userid and the recomputed salted hash match. Any row found means
    ''' True.
    ''' </summary>
    Public Function Login(ByVal UserID As String, ByVal Password As String, Optional ByVal blnIgnorecase As Boolean = True) As Boolean
        Try
            Dim Salt As String
            Dim Pwd As String
            Dim objCommand As New OleDbCommand

            objCommand.Connection = m_con
            objCommand.CommandText = "select salt from USERS where userid = ?"
            objCommand.Parameters.AddWithValue("?", If(UserID, ""))
            Salt = objCommand.ExecuteScalar()
            ' An unknown userid makes ExecuteScalar return Nothing, and in Visual Basic Nothing
            ' equals "", so the method returns False without hashing.
            If Salt = "" Then Return False
            Pwd = CreatePasswordHash(Password, Salt)
            If blnIgnorecase = True Then
                objCommand.CommandText = "select count(*) from USERS where userid = ? and PasswordX = ?"
            Else 'this option doesn't work
                objCommand.CommandText = "select count(*) from USERS where userid = ? and PasswordX = ?"
            End If
            ' The UserID parameter from the salt query is still attached, so this second parameter
            ' fills PasswordX = ? and the first fills userid = ?.
            objCommand.Parameters.AddWithValue("?", If(Pwd, ""))
            If objCommand.ExecuteScalar = 0 Then Return False
        Catch ex As Exception
            Throw ex
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Creates a user with a fresh salt and its salted hash. It throws an Exception with a readable
    ''' message when either the userid or the display name already exists, and the userid is checked
    ''' first.
    ''' </summary>
    Public Function AddUser(ByVal Name As String, ByVal UserID As String, ByVal Password As String) As Boolean
        ' CreateSalt(5) allocates New Byte(5), which is six bytes because the bound is an upper
        ' index. In Base64 that becomes an 8-character salt.
        Dim Salt As String = CreateSalt(5)
        Dim PasswordX As String = CreatePasswordHash(Password, Salt)

        Try


            Dim objCommand As New OleDbCommand

            objCommand.Connection = m_con
            objCommand.CommandText = "select count(*) from users where userid = ?"
            objCommand.Parameters.AddWithValue("?", If(UserID, ""))
            If objCommand.ExecuteScalar > 0 Then
                Throw New Exception("User id = " & UserID & " already exists. Add user denied.")
            End If

            objCommand.CommandText = "select count(*) from users where name = ?"
            ' Parameters are cleared before each new statement here because every query in this
            ' method binds a different set of values.
            objCommand.Parameters.Clear()
            objCommand.Parameters.AddWithValue("?", If(Name, ""))
            If objCommand.ExecuteScalar > 0 Then
                Throw New Exception("Name = " & Name & " already exists. Add user denied.")
            End If

            ' Only the hash and the salt are stored, never the plain password. Login later
            ' rebuilds the hash from the supplied password and this salt.
            objCommand.CommandText = "insert into users (Name, UserID, Passwordx, Salt) values (?, ?, ?, ?)"
            objCommand.Parameters.Clear()
            objCommand.Parameters.AddWithValue("?", If(Name, ""))
            objCommand.Parameters.AddWithValue("?", If(UserID, ""))
            objCommand.Parameters.AddWithValue("?", If(PasswordX, ""))
            objCommand.Parameters.AddWithValue("?", If(Salt, ""))
            objCommand.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Replaces a user's salt and hash with a newly generated pair, so the old password stops
    ''' matching. The return is True even when no row has that userid, since the affected-row count
    ''' is not read.
    ''' </summary>
    Public Function SetPassword(ByVal UserID As String, ByVal Password As String) As Boolean
        Dim Salt As String = CreateSalt(5)
        Dim PasswordX As String = CreatePasswordHash(Password, Salt)

        Try
            Dim objCommand As New OleDbCommand

            objCommand.Connection = m_con
            objCommand.CommandText = "update users set Passwordx = ?, salt = ? where userid = ?"
            objCommand.Parameters.AddWithValue("?", If(PasswordX, ""))
            objCommand.Parameters.AddWithValue("?", If(Salt, ""))
            objCommand.Parameters.AddWithValue("?", If(UserID, ""))
            objCommand.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns False when the userid does not exist. Otherwise it removes the user row and then
    ''' every role assignment for that userid, each time reusing the one bound UserID parameter.
    ''' </summary>
    Public Function DeleteUser(ByVal UserID As String) As Boolean

        Try


            Dim objCommand As New OleDbCommand

            objCommand.Connection = m_con
            objCommand.CommandText = "select count(*) from users where userid = ?"
            objCommand.Parameters.AddWithValue("?", If(UserID, ""))
            If objCommand.ExecuteScalar = 0 Then Return False

            objCommand.CommandText = "delete from users where userid = ?"
            objCommand.ExecuteNonQuery()

            objCommand.CommandText = "delete from userrole where userid = ?"
            objCommand.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        End Try


        Return True

    End Function

    ''' <summary>
    ''' Returns only the Name and UserID columns, so the stored hashes and salts are never handed to
    ''' callers.
    ''' </summary>
    Public Function GetUsers() As DataTable
        Dim objDataTable As New DataTable
        Dim objDataAdapter As New OleDbDataAdapter
        Dim SelectCommand As New OleDbCommand

        SelectCommand.CommandText = "select Name, UserID from users"
        SelectCommand.Connection = m_con
        objDataAdapter.SelectCommand = SelectCommand
        objDataAdapter.Fill(objDataTable)

        Return objDataTable
    End Function

    Public Function GetRoles() As DataTable
        Dim objDataTable As New DataTable
        Dim objDataAdapter As New OleDbDataAdapter
        Dim SelectCommand As New OleDbCommand

        SelectCommand.CommandText = "select * from ROLE"
        SelectCommand.Connection = m_con
        objDataAdapter.SelectCommand = SelectCommand
        objDataAdapter.Fill(objDataTable)
        SelectCommand.Dispose()
        objDataAdapter.Dispose()

        Return objDataTable
    End Function

    ''' <summary>
    ''' Joins userrole to role so each assigned role id comes back with its description. The userid
    ''' is bound as a parameter.
    ''' </summary>
    Public Function GetUserRoles(ByVal UserID As String) As DataTable
        Dim objDataTable As New DataTable
        Dim objDataAdapter As New OleDbDataAdapter
        Dim SelectCommand As New OleDbCommand

        SelectCommand.CommandText = "select distinct role, userid, description from USERROLE, role where userrole.role = role.roleid and userid = ?"
        SelectCommand.Parameters.AddWithValue("?", If(UserID, ""))
        SelectCommand.Connection = m_con
        objDataAdapter.SelectCommand = SelectCommand
        objDataAdapter.Fill(objDataTable)
        objDataAdapter.Dispose()
        SelectCommand.Dispose()

        Return objDataTable
    End Function

    Public Function HasRole(ByVal UserID As String, ByVal Role As Integer) As Boolean
        Dim objDataTable As New DataTable
        Dim objDataAdapter As New OleDbDataAdapter
        Dim SelectCommand As New OleDbCommand

        ' The integer role is written into the SQL text while the userid is bound. The result is
        ' True when at least one matching assignment row exists.
        SelectCommand.CommandText = "select count(*) from userrole where userid = ? and role = " & Role
        SelectCommand.Parameters.AddWithValue("?", If(UserID, ""))
        SelectCommand.Connection = m_con
        If SelectCommand.ExecuteScalar > 0 Then
            SelectCommand.Dispose()
            Return True
        End If
        SelectCommand.Dispose()
        Return False
    End Function

    ''' <summary>
    ''' Assigns a role to a user unless that pair already exists, so repeated calls leave a single
    ''' row.
    ''' </summary>
    Public Sub AddUserRole(ByVal UserID As String, ByVal Role As Integer)
        Dim UpdateCommand As New OleDbCommand

        UpdateCommand.CommandText = "select count(*) from userrole where userid = ? and role = " & Role
        UpdateCommand.Parameters.AddWithValue("?", If(UserID, ""))
        UpdateCommand.Connection = m_con
        If UpdateCommand.ExecuteScalar > 0 Then Exit Sub

        ' The userid parameter bound for the count query is reused here for the insert's single
        ' placeholder.
        UpdateCommand.CommandText = "insert into userrole (userid, role) values (?, " & Role & ")"
        UpdateCommand.ExecuteNonQuery()
        UpdateCommand.Dispose()
    End Sub

    ''' <summary>
    ''' Adds a role with a new id only when no role already has the same description, and returns
    ''' False when one does.
    ''' </summary>
    Public Function AddRole(ByVal Role As String) As Boolean

        Dim UpdateCommand As New OleDbCommand
        Dim NewID As Integer

        UpdateCommand.CommandText = "select count(*) from role where description = ?"
        UpdateCommand.Parameters.AddWithValue("?", If(Role, ""))
        UpdateCommand.Connection = m_con
        If UpdateCommand.ExecuteScalar > 0 Then
            Return False
        End If

        ' The new id comes from GetUpdateRoleID. The description is still bound from the earlier
        ' Role parameter and fills the insert's placeholder.
        NewID = GetUpdateRoleID()

        UpdateCommand.CommandText = "insert into role (roleid, description) values (" & NewID & ",  ?)"
        UpdateCommand.ExecuteNonQuery()
        UpdateCommand.Dispose()
        Return True
    End Function

    Public Function DeleteRole(ByVal Role As Integer) As Boolean
        Dim UpdateCommand As New OleDbCommand

        UpdateCommand.Connection = m_con
        ' Removes the role row first and then its rows in applicationauthorization. The method
        ' returns True whether or not any rows were deleted.
        UpdateCommand.CommandText = "delete from role where roleid = " & Role
        UpdateCommand.ExecuteNonQuery()

        'delete all references of role in applicationauthorization
        UpdateCommand.CommandText = "delete from applicationauthorization where role = " & Role
        UpdateCommand.ExecuteNonQuery()

        UpdateCommand.Dispose()

        Return True
    End Function

    ''' <summary>
    ''' Removes one user-role assignment. The role id is written into the SQL text and the userid is
    ''' bound.
    ''' </summary>
    Public Sub RemoveUserRole(ByVal UserID As String, ByVal Role As Integer)
        Dim UpdateCommand As New OleDbCommand
        UpdateCommand.CommandText = "delete from userrole  where userid = ? and role = " & Role
        UpdateCommand.Parameters.AddWithValue("?", If(UserID, ""))

        UpdateCommand.Connection = m_con
        UpdateCommand.ExecuteNonQuery()
        UpdateCommand.Dispose()

    End Sub

    ''' <summary>
    ''' Reports whether logstatus for the user is exactly 1. Status is an untyped Object so that it
    ''' can hold Nothing, DBNull or the number itself.
    ''' </summary>
    Public Function IsUserLogged(ByVal UserID As String) As Boolean
        Dim Command As New OleDbCommand
        Dim Status
        Command.CommandText = "select logstatus from ""USERS""  where userid = ?"
        Command.Parameters.AddWithValue("?", If(UserID, ""))
        Command.Connection = m_con
        Status = Command.ExecuteScalar
        ' A NULL logstatus becomes False. A missing user gives Nothing, which compares as 0 below.
        ' Both cases end as not logged.
        If IsDBNull(Status) Then
            Status = False
        End If
        If Status = 1 Then
            Status = True
        Else
            Status = False
        End If
        Command.Dispose()
        Return Status
    End Function

    ''' <summary>
    ''' Writes the given integer into logstatus for the userid. IsUserLogged treats only the value 1
    ''' as logged in.
    ''' </summary>
    Public Sub SetUserLogstatus(ByVal UserID As String, ByVal Status As Integer)
        Dim Command As New OleDbCommand
        Dim ret As Boolean
        Command.CommandText = "update ""USERS""  set logstatus = " & Status & " where userid = ?"
        Command.Parameters.AddWithValue("?", If(UserID, ""))
        Command.Connection = m_con
        ret = Command.ExecuteScalar
        Command.Dispose()
    End Sub

    ''' <summary>
    ''' Fills isize + 1 random bytes from the cryptographic generator and returns them
    ''' Base64-encoded for storage.
    ''' </summary>
    Private Function CreateSalt(ByVal isize As Integer) As String
        Dim ran As New System.Security.Cryptography.RNGCryptoServiceProvider
        Dim salt As Byte() = New Byte(isize) {}
        ran.GetBytes(salt)
        Return Convert.ToBase64String(salt)
    End Function

    ''' <summary>
    ''' Appends the salt to the password and hashes the combined text with SHA1 through
    ''' FormsAuthentication, which returns a hexadecimal string. Login and the user-creating methods
    ''' must all use this same order of password and salt so that the hashes match.
    ''' </summary>
    Private Function CreatePasswordHash(ByVal pwd As String, ByVal salt As String) As String
        Dim saltAndPwd As String = pwd & salt
        Dim PasswordHash As String = ""
        PasswordHash = FormsAuthentication.HashPasswordForStoringInConfigFile(saltAndPwd, "SHA1")
        Return PasswordHash
    End Function

    ''' <summary>
    ''' Takes a lock on a message by inserting a lockmessage row, but only when no row for that
    ''' msgid exists yet. On a conflict it shows the current holder in a message box and returns
    ''' False.
    ''' </summary>
    Public Function LockMessage(ByVal MSGID As Integer, ByVal UserID As String) As Boolean
        Dim Locker As String
        Dim LogCommand As New OleDbCommand

        LogCommand.CommandText = "Select userid from lockmessage where msgid = " & MSGID
        LogCommand.Connection = m_con
        Locker = LogCommand.ExecuteScalar
        ' ExecuteScalar returns Nothing when no lock exists, and Nothing = "" is True. Any
        ' existing holder blocks the lock, including the same user.
        If Not Locker = "" Then
            MsgBox("Record is currently locked by " & Locker)
            LogCommand.Dispose()
            Return False
        End If

        LogCommand.CommandText = "insert into lockmessage(msgid, userid) values (" & MSGID & ", ?)"
        LogCommand.Parameters.AddWithValue("?", If(UserID, ""))
        LogCommand.ExecuteNonQuery()
        LogCommand.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Releases a message lock when it is unlocked or held by UserID. A lock held by another user
    ''' is reported in a message box and kept.
    ''' </summary>
    Public Function UnlockMessage(ByVal MSGID As Integer, ByVal UserID As String) As Boolean
        Dim LogCommand As New OleDbCommand
        Dim Locker As String

        LogCommand.CommandText = "Select userid from lockmessage where msgid = " & MSGID
        LogCommand.Connection = m_con
        Locker = LogCommand.ExecuteScalar
        If Not Locker = "" And Not Locker = UserID Then
            MsgBox("Record is currently locked by " & Locker)
            LogCommand.Dispose()
            Return False
        End If

        ' The delete matches on msgid alone, so it clears that message's lock whoever the row
        ' names.
        LogCommand.CommandText = "delete from lockmessage where msgid =" & MSGID
        LogCommand.ExecuteNonQuery()
        LogCommand.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Locker receives the row count as a string, and the &gt; 0 comparison converts it back to a
    ''' number. Any lock row for the msgid counts as locked.
    ''' </summary>
    Public Function IsMessageLocked(ByVal MSGID As Integer) As Boolean
        Dim LogCommand As New OleDbCommand
        Dim Locker As String

        LogCommand.CommandText = "Select count(*) from lockmessage where msgid = " & MSGID
        LogCommand.Connection = m_con
        Locker = LogCommand.ExecuteScalar
        If Locker > 0 Then
            LogCommand.Dispose()
            Return True
        Else
            LogCommand.Dispose()
            Return False
        End If
    End Function

    ''' <summary>
    ''' Drops every lock held by the user in one statement, whatever the messages are.
    ''' </summary>
    Public Sub UnlockAllMessages(ByVal UserID As String)
        Dim objCommand As New OleDbCommand

        objCommand.CommandText = "delete from lockmessage where userid = ?"
        objCommand.Parameters.AddWithValue("?", If(UserID, ""))
        objCommand.Connection = m_con
        objCommand.ExecuteNonQuery()
        objCommand.Dispose()
    End Sub

    ''' <summary>
    ''' Deletes a whole import batch, child tables first, and it also clears useractionlog. OBR rows
    ''' go before OBX, so the OBX and combined-text rows are removed afterwards as rows whose pathid
    ''' no longer appears in obr.
    ''' </summary>
    Public Sub xDeleteBatch(ByVal BatchID As Integer)
        Dim DeleteCommand As New OleDbCommand
        DeleteCommand.Connection = m_con
        DeleteCommand.CommandText = "update importlog set STATUS = 3 where importid = " & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete header
        DeleteCommand.CommandText = "delete from msh where msgid in (select msgid from hl7messages where importid =  " & BatchID & ")"
        DeleteCommand.ExecuteNonQuery()

        'delete patient info
        DeleteCommand.CommandText = "delete from pid where msgid in (select msgid from hl7messages where importid =  " & BatchID & ")"
        DeleteCommand.ExecuteNonQuery()

        'delete PV1
        DeleteCommand.CommandText = "delete from pv1 where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        DeleteCommand.ExecuteNonQuery()

        'delete ORC
        DeleteCommand.CommandText = "delete from orc where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        DeleteCommand.ExecuteNonQuery()

        'delete OBR
        DeleteCommand.CommandText = "delete from obr where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        DeleteCommand.ExecuteNonQuery()

        'delete OBX
        DeleteCommand.CommandText = "delete from obx where pathid not in (select pathid from obr)"
        ' This condition is not limited to the batch. It removes every obx row in the table whose
        ' pathid has no obr row.
        DeleteCommand.ExecuteNonQuery()

        'delete OBXCOMBINEDTEXTS
        DeleteCommand.CommandText = "delete from obxcombinedtexts where pathid not in (select pathid from obr)"
        DeleteCommand.ExecuteNonQuery()

        'delete ERRORLOGS
        DeleteCommand.CommandText = "delete from errorslog where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        DeleteCommand.ExecuteNonQuery()

        'delete ABSTRACT
        DeleteCommand.CommandText = "delete from abstract where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        DeleteCommand.ExecuteNonQuery()

        'delete log
        DeleteCommand.CommandText = "delete from useractionlog where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        DeleteCommand.ExecuteNonQuery()

        'delete hl7message
        DeleteCommand.CommandText = "delete from hl7messages where importid = " & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete log
        DeleteCommand.CommandText = "delete from importlog where importid = " & BatchID
        DeleteCommand.ExecuteNonQuery()

        DeleteCommand.Dispose()
    End Sub

    ''' <summary>
    ''' Deletes an import batch. The importlog row is first marked with STATUS 3, then the batch's
    ''' rows are removed from each child table through joins on hl7messages, then the messages, and
    ''' finally the importlog row.
    ''' </summary>
    Public Sub DeleteBatch(ByVal BatchID As Integer)
        Dim DeleteCommand As New OleDbCommand
        DeleteCommand.Connection = m_con
        DeleteCommand.CommandText = "update importlog set STATUS = 3 where importid = " & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete header
        DeleteCommand.CommandText = "delete msh.* from msh inner join hl7messages on msh.msgid = hl7messages.msgid where importid= " & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete patient info
        DeleteCommand.CommandText = "delete pid.* from pid inner join hl7messages on pid.msgid = hl7messages.msgid where importid=  " & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete PV1
        DeleteCommand.CommandText = "delete pv1.* from pv1 inner join hl7messages on pv1.msgid = hl7messages.msgid where importid=" & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete ORC
        DeleteCommand.CommandText = "delete orc.* from orc inner join hl7messages on orc.msgid = hl7messages.msgid where importid = " & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete OBX
        DeleteCommand.CommandText = "delete obx.* from (obx inner join obr on obx.pathid = obr.pathid) inner join hl7messages on hl7messages.msgid = obr.msgid where hl7messages.importid = " & BatchID
        ' OBX and combined-text rows are reached only through obr.pathid, so these two deletes
        ' must run while the batch's OBR rows still exist.
        DeleteCommand.ExecuteNonQuery()

        'delete OBXCOMBINEDTEXTS
        DeleteCommand.CommandText = "delete obxcombinedtexts.* from (obxcombinedtexts inner join obr on obxcombinedtexts.pathid = obr.pathid) inner join hl7messages on hl7messages.msgid = obr.msgid where hl7messages.importid = " & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete OBR
        DeleteCommand.CommandText = "delete obr.* from obr inner join hl7messages on obr.msgid = hl7messages.msgid where importid =  " & BatchID
        ' OBR goes only after the tables that depend on it for their join to the batch.
        DeleteCommand.ExecuteNonQuery()

        'delete ERRORLOGS
        DeleteCommand.CommandText = "delete errorslog.* from errorslog inner join hl7messages on errorslog.msgid = hl7messages.msgid where importid =  " & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete ABSTRACT
        DeleteCommand.CommandText = "delete abstract.* from abstract inner join hl7messages on abstract.msgid = hl7messages.msgid where importid =  " & BatchID
        DeleteCommand.ExecuteNonQuery()

        'delete hl7message
        DeleteCommand.CommandText = "delete from hl7messages where importid = " & BatchID
        ' hl7messages is deleted after all of its child tables, because every earlier statement
        ' finds its rows by joining on it.
        DeleteCommand.ExecuteNonQuery()

        'delete log
        DeleteCommand.CommandText = "delete from importlog where importid = " & BatchID
        DeleteCommand.ExecuteNonQuery()

        DeleteCommand.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the pipe-delimited field map in sequence order. Rows without a datafieldname are
    ''' left out.
    ''' </summary>
    Public Function GetPipeMap() As DataTable
        Dim SelectCommand As New OleDbCommand
        SelectCommand.Connection = m_con
        SelectCommand.CommandText = "select * from pipedelimitedmap where datafieldname is not null order by sequence"
        Dim objDataTable As New DataTable
        Dim objDataAdapter As New OleDbDataAdapter
        objDataAdapter.SelectCommand = SelectCommand
        objDataAdapter.Fill(objDataTable)
        objDataAdapter.Dispose()
        Return objDataTable
    End Function
End Class
