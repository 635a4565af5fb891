' Stand-in for the engine's ESSa10 library (sign-in, company settings, users, roles, sessions),
' working on the engine stand-in's SQLite store (see ESCommon.vb).
Imports ESCommon

Namespace ESSa10

    Public Enum CESEnum_LoginErrResult
        esLoginNoErr = 0
        esIsNoFingerTemplate = 1
    End Enum

    Public Enum CESEnum_RoleType
        esRole = 1
        CesRgRole = 1
    End Enum

    Public Enum CESEnum_UserType
        Esp_Side_Domain = 1
    End Enum

    Public Structure CESType_UserOption
        ''' <summary>The window opened first: 1 work bench, 2 form list, 3 folder list, 4 a new form of DftRtId.</summary>
        Public DftWin As Integer
        Public DftRtId As String
        Public ShowDoneWi As Integer
    End Structure

    Public Structure CESType_FilterUser
        ''' <summary>Only the users whose manager this user is.</summary>
        Public mgrId As String
    End Structure

    Public Structure CESType_UserRole
        Public roleId As Integer
    End Structure

    Partial Public Class ESAgent
        Inherits EngineObject

        ''' <summary>A connection state before sign-in: server, port and account set, no session.</summary>
        Public Function getConnState(ByVal server As String, ByVal port As String, Optional ByVal p3 As Object = Nothing, Optional ByVal p4 As Object = Nothing, Optional ByVal db As String = "") As CESType_ConnState
            Return Store.NewState(server, port, db)
        End Function

        ''' <summary>
        ''' Signs a user in: opens a server session and fills both states. A wrong password, an unknown or a locked
        ''' account is refused; an expired password is refused with pwdLost set and the states filled (without a
        ''' session) so that the password can be changed. Once errPwdTimes (the wrong tries the page counted) reaches
        ''' es_home.maxErrPwdTimes (when set), the account is locked. The edition reported is the store's.
        ''' Fingerprints (ESSa10.Fp.vb): an empty password for an account with templates is answered with
        ''' esIsNoFingerTemplate and the templates; uidMatchedByFp then signs in the user whose template matched.
        ''' </summary>
        Public Function login(ByVal server As String, ByVal port As Object, ByVal db As String, ByVal uid As String, ByVal pwd As String,
                              ByRef connState As CESType_ConnState, ByRef loginState As CESType_LoginState, ByRef pwdLost As Boolean,
                              ByVal appNo As CESEnum_AppNo, ByVal clientVersion As String, ByVal verify As Integer,
                              Optional ByRef useOtp As Boolean = False, Optional ByVal p13 As Object = Nothing,
                              Optional ByVal ip As String = "", Optional ByVal host As String = "", Optional ByVal errPwdTimes As Integer = 0,
                              Optional ByVal p17 As Boolean = False, Optional ByVal p18 As String = "", Optional ByVal p19 As Boolean = False,
                              Optional ByRef errCode As CESEnum_LoginErrResult = CESEnum_LoginErrResult.esLoginNoErr,
                              Optional ByRef fpTemplates As String = "", Optional ByRef fpUserIds As String = "",
                              Optional ByVal uidMatchedByFp As Long = 0, Optional ByVal p24 As String = "") As Boolean
            ClearErr()
            pwdLost = False
            Dim u As DataRow = If(uidMatchedByFp <> 0, FpMatchedUser(uidMatchedByFp, uid), Store.Row("select * from es_user where login=@p0", uid))
            Dim home As DataRow = Store.Row("select * from es_home")
            If u IsNot Nothing AndAlso home("maxErrPwdTimes") > 0 AndAlso errPwdTimes >= home("maxErrPwdTimes") Then
                Store.Exec("update es_user set locked=1 where id=@p0", u("id"))
                Return Fail(24607, "Too many wrong passwords: this account is locked.")
            End If
            If uidMatchedByFp = 0 AndAlso (u Is Nothing OrElse Not Store.CheckPwd(pwd, u("pwd"))) Then Return FpOrFail(uid, pwd, errCode, fpTemplates, fpUserIds)
            If u Is Nothing Then Return Fail(24601, "Wrong user name or password.")
            If u("locked") <> 0 Then Return Fail(24607, "This account is locked and has no right to use the system.")

            connState = Store.NewState(server, CStr(port), db)
            connState.uid = u("login")
            connState.userId = CStr(u("id"))
            connState.userName = u("name")
            connState.appId = appNo
            loginState = New CESType_LoginState
            loginState.userId = u("id")
            loginState.userLogin = u("login")
            loginState.userName = u("name")
            loginState.isAdmin = u("isAdmin") <> 0
            loginState.isDeptAdmin = u("isDeptAdmin") <> 0
            loginState.isDesigner = u("isDesigner") <> 0
            loginState.isNoticeAdmin = u("isNoticeAdmin") <> 0
            loginState.isProcessAdmin = u("isProcAdmin") <> 0
            loginState.uType = u("uType")
            loginState.edition = home("edition")
            loginState.un = home("licUsers")
            useOtp = u("useOtp") <> 0

            If home("pwdDays") > 0 AndAlso u("uType") = 0 AndAlso
                (IsDBNull(u("pwdChanged")) OrElse CDate(u("pwdChanged")).AddDays(home("pwdDays")) < DateTime.Now) Then
                pwdLost = True
                Return Fail(24608, "The password has expired and must be changed.")
            End If

            connState.sesId = Guid.NewGuid().ToString("N")
            connState.assigned = 1
            Store.Exec("insert into es_session (sesId, userId, db, appNo, ip, host, loginTime) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6)",
                       connState.sesId, u("id"), If(db, ""), CInt(appNo), If(ip, ""), If(host, ""), Store.Now())
            Return True
        End Function
    End Class

    Public Class ESAgentClass
        Inherits ESAgent
    End Class

    ''' <summary>Company settings, registration and OTP switches; read by conn, written by Save.</summary>
    Public Class ESHome
        Inherits EngineObject

        Public CompanyName, Address, Zip, Tel, Fax, Email, WebUrl, BankName, BankAccount, TaxNo, jPerson As String
        Public acctDay, acctTime As Integer
        Public AllowOuter, regUserEnabled, useOTPAuth As Boolean
        Public RegPrompt, EmailContent As String
        Private m_autoRegUser As Boolean

        Public Shadows Function conn(ByVal state As CESType_ConnState) As Boolean
            MyBase.conn(state)
            Dim r As DataRow = Store.Row("select * from es_home")
            CompanyName = r("companyName") : Address = r("address") : Zip = r("zip") : Tel = r("tel") : Fax = r("fax")
            Email = r("email") : WebUrl = r("webUrl") : BankName = r("bankName") : BankAccount = r("bankAccount")
            TaxNo = r("taxNo") : jPerson = r("jPerson") : acctDay = r("acctDay") : acctTime = r("acctTime")
            AllowOuter = r("allowOuter") <> 0 : regUserEnabled = r("regUserEnabled") <> 0 : useOTPAuth = r("useOtpAuth") <> 0
            m_autoRegUser = r("autoRegUser") <> 0
            RegPrompt = r("regPrompt") : EmailContent = r("emailContent")
            Return True
        End Function

        Public ReadOnly Property AutoRegUser As Boolean
            Get
                Return m_autoRegUser
            End Get
        End Property

        ''' <summary>Writes the company settings back; needs an open session.</summary>
        Public Function Save() As Boolean
            If Not InSession() Then Return False
            Store.Exec("update es_home set companyName=@p0, address=@p1, zip=@p2, tel=@p3, fax=@p4, email=@p5, webUrl=@p6, bankName=@p7, bankAccount=@p8, taxNo=@p9, jPerson=@p10, acctDay=@p11, acctTime=@p12",
                       CompanyName, Address, Zip, Tel, Fax, Email, WebUrl, BankName, BankAccount, TaxNo, jPerson, acctDay, acctTime)
            Return True
        End Function
    End Class

    Public Class ESHomeClass
        Inherits ESHome
    End Class

    ''' <summary>One user: GetOne loads its fields; a request for an account fills them and calls Reg.</summary>
    Partial Public Class ESUser
        Inherits EngineObject

        Public Id, uType As Integer
        Public Name, login, FirstName, LastName, Email, MobilePhone, deptName As String
        ''' <summary>Only set for Reg (plain text; stored hashed).</summary>
        Public pwd As String
        Public noAgent, pwdNoChange, isAdministrator, isDeptAdmin, isDesigner, isNoticeAdmin, isProcAdmin As Boolean

        Friend Sub Load(ByVal r As DataRow)
            Id = r("id") : uType = r("uType") : Name = r("name") : login = r("login") : deptName = r("deptName")
            noAgent = r("noAgent") <> 0 : pwdNoChange = r("pwdNoChange") <> 0 : isAdministrator = r("isAdmin") <> 0
            isDeptAdmin = r("isDeptAdmin") <> 0 : isDesigner = r("isDesigner") <> 0 : isNoticeAdmin = r("isNoticeAdmin") <> 0
            isProcAdmin = r("isProcAdmin") <> 0
            deptId = r("deptId") : BuiltIn = r("builtIn") <> 0 : Locked = r("locked") <> 0
        End Sub

        ''' <summary>keyType 1: by id, 2: by name, 3: by login.</summary>
        Public Function GetOne(ByVal keyType As Integer, ByVal key As Object, Optional ByVal p3 As Object = Nothing, Optional ByVal p4 As Boolean = False, Optional ByVal p5 As Boolean = False, Optional ByVal p6 As Boolean = False, Optional ByVal p7 As Boolean = False) As Boolean
            ClearErr()
            Dim col As String = If(keyType = 1, "u.id", If(keyType = 2, "u.name", "u.login"))
            Dim r As DataRow = Store.Row("select u.*, ifnull(d.name,'') as deptName from es_user u left join es_dept d on d.id=u.deptId where " & col & "=@p0", CStr(key))
            If r Is Nothing Then Return Fail(24603, "No such user: " & CStr(key))
            Load(r)
            Return True
        End Function

        ''' <summary>The options of a user; 0 means the loaded user (or else the connection's).</summary>
        Public Function GetOption(ByVal userId As Object) As CESType_UserOption
            ClearErr()
            Dim o As New CESType_UserOption
            If Val(userId) = 0 Then userId = If(Id <> 0, Id, Val(m_state.userId))
            Dim r As DataRow = Store.Row("select dftWin, dftRtId, showDoneWi from es_user where id=@p0", Val(userId))
            If r Is Nothing Then
                Fail(24603, "No such user: " & CStr(userId))
                Return o
            End If
            o.DftWin = r("dftWin")
            o.DftRtId = r("dftRtId")
            o.ShowDoneWi = r("showDoneWi")
            Return o
        End Function

        ''' <summary>The user's saved list layouts (XML), or "".</summary>
        Public Function GetShowField(ByVal userId As Object) As String
            ClearErr()
            Dim v As Object = Store.Scalar("select showField from es_user where id=@p0", Val(userId))
            If v Is Nothing Then Fail(24603, "No such user: " & CStr(userId)) : Return ""
            Return v
        End Function

        ''' <summary>Changes the password of the account login after checking its old password.</summary>
        Public Function ChgPwd(ByVal oldPwd As String, ByVal newPwd As String, ByVal login As String) As Boolean
            ClearErr()
            Dim u As DataRow = Store.Row("select * from es_user where login=@p0", login)
            If u Is Nothing OrElse Not Store.CheckPwd(oldPwd, u("pwd")) Then Return Fail(24611, "The old password is wrong.")
            If u("uType") <> 0 OrElse u("pwdNoChange") <> 0 Then Return Fail(24612, "The password of this account cannot be changed here.")
            Store.Exec("update es_user set pwd=@p0, pwdChanged=@p1 where id=@p2", Store.HashPwd(newPwd), Store.Now(), u("id"))
            Return True
        End Function

        ''' <summary>A new password would go out by mail, and no mail server is here: the account is only looked up.</summary>
        Public Function ResetPwd(ByVal login As String) As Boolean
            ClearErr()
            If Store.Scalar("select count(*) from es_user where login=@p0", login) = 0 Then Return Fail(24603, "No such user: " & login)
            Return Fail(24613, "No mail server is set up to send a new password; ask the administrator.")
        End Function

        ''' <summary>False (and the login in msg) when the login of the new user is taken.</summary>
        Public Function checkUnique(ByRef msg As String) As Boolean
            ClearErr()
            If Store.Scalar("select count(*) from es_user where login=@p0", login) = 0 Then Return True
            msg = login
            Return False
        End Function

        ''' <summary>
        ''' A request for an account: adds the user that the fields describe, in department p1 (none: 0), when the company allows requests.
        ''' Without automatic approval the new account stays locked until an administrator unlocks it.
        ''' </summary>
        Public Function Reg(ByVal p1 As String, ByVal p2 As String) As Boolean
            ClearErr()
            Dim home As DataRow = Store.Row("select regUserEnabled, autoRegUser from es_home")
            If home("regUserEnabled") = 0 Then Return Fail(24610, "Requests for new accounts are not accepted.")
            If String.IsNullOrEmpty(login) OrElse String.IsNullOrEmpty(Name) Then Return Fail(24614, "A new account needs a login and a name.")
            If Not checkUnique("") Then Return Fail(24615, "The login is taken: " & login)
            Store.Exec("insert into es_user (login, name, firstName, lastName, email, mobilePhone, pwd, pwdChanged, locked, deptId) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9)",
                       login, Name, If(FirstName, ""), If(LastName, ""), If(Email, ""), If(MobilePhone, ""), Store.HashPwd(pwd), Store.Now(), If(home("autoRegUser") = 0, 1, 0), Val(p1))
            Return True
        End Function
    End Class

    Public Class ESUserClass
        Inherits ESUser
    End Class

    ''' <summary>A list of users: setFilter, then GetAll (ESSa10.Admin.vb).</summary>
    Partial Public Class ESUsers
        Inherits EngineList(Of ESUser)

        Private m_filter As CESType_FilterUser

        Public Sub setFilter(ByVal filter As CESType_FilterUser)
            m_filter = filter
        End Sub

    End Class

    Public Class ESUsersClass
        Inherits ESUsers
    End Class

    Public Class ESDept
        Inherits EngineObject
    End Class

    Public Class ESDeptClass
        Inherits ESDept
    End Class

    ''' <summary>The roles of a user.</summary>
    Public Class ESUserRoles
        Inherits EngineList(Of CESType_UserRole)

        Public Sub Connect(ByVal state As CESType_ConnState)
            conn(state)
        End Sub

        Public Function getUserRoles(ByVal roleType As CESEnum_RoleType, ByVal userId As Object, ByVal p3 As Integer, ByVal p4 As Object) As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            For Each r As DataRow In Store.Query("select roleId from es_userrole where userId=@p0 order by roleId", Val(userId)).Rows
                Dim ur As New CESType_UserRole
                ur.roleId = r("roleId")
                m_items.Add(ur)
            Next
            Return True
        End Function
    End Class

    Public Class ESUserRolesClass
        Inherits ESUserRoles
    End Class

    Public Class ESSessions
        Inherits EngineObject

        ''' <summary>
        ''' Lets the session's signed-in user act for uid: allowed when uid has made that user its agent and the
        ''' agency is in force now (see ESCore.ESAgentSet).
        ''' </summary>
        Public Function OnBehalf(ByVal sesId As String, ByVal uid As Object) As Boolean
            m_state.sesId = sesId
            If Not InSession() Then Return False
            Dim s As DataRow = Store.Row("select userId, agentId from es_session where sesId=@p0", sesId)
            Dim self As Long = If(s("agentId") <> 0, s("agentId"), s("userId"))
            If Not ESCore.ESAgentSet.InForce(Val(uid), self) Then Return Fail(24620, "This user has not made you the agent.")
            Store.Exec("update es_session set userId=@p0, agentId=@p1 where sesId=@p2", Val(uid), self, sesId)
            Return True
        End Function
    End Class

    Public Class ESSessionsClass
        Inherits ESSessions
    End Class

End Namespace
