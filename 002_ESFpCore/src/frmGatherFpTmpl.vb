' Runs a modal dialog that captures a main and a backup fingerprint template through two COM
' objects whose ProgIDs are read from fpInterfaces.xml: one reads raw images from the scanner, the
' other turns images into features, merges them and matches them. Each capture or test runs on a
' worker thread that presses the scanner three times (or once for a test) and reports progress
' through Invoke-based helpers that update labels, buttons and the picture box. The cmdReGather
' button's Enabled state marks a read in progress, so cancel, close and re-gather know when to
' abort the pending driver read. Templates are kept as Base64 strings and copied to the public
' fields only when OK is pressed.
Imports CoESFpAppLib
Imports CoESFpDriverLib


Friend Class frmGatherFpTmpl

    ''' <summary>
    ''' ProgID of the scanner driver object, read from the IFpDriver entry; sProgId1 below holds the
    ''' ProgID of the image-processing object from the IFpApp entry. Load stops early if either is
    ''' still empty.
    ''' </summary>
    Private sProgId As String = ""
    Private sProgId1 As String = ""
    Public Title As String
    Public Message As String

    ''' <summary>
    ''' Results read by the caller after the dialog closes. They are filled only by cmdOk_Click,
    ''' together with m_OK; cancelling leaves them at their initial values.
    ''' </summary>
    Public m_sMainFpTemplate As String = ""
    Public m_sSndFpTemplate As String = ""
    Public m_OK As Boolean = False
    ''' <summary>
    ''' Working Base64 templates written by the capture threads. They only reach the public fields
    ''' when OK is pressed, so a capture can be redone or abandoned without touching the caller's
    ''' values.
    ''' </summary>
    Private m_sMainFpTemplate1 As String = ""
    Private m_sSndFpTemplate1 As String = ""

    ''' <summary>
    ''' Image width, height and template size are passed to GetSize during Load. They size every
    ''' image, feature and template buffer in the capture and test routines.
    ''' </summary>
    Private imageX As Integer
    Private imageY As Integer
    Private templateSize As Integer
    Private picturePath As String
    Private thread1 As System.Threading.Thread
    Private thread2 As System.Threading.Thread
    Private thread3 As System.Threading.Thread


    ''' <summary>
    ''' Loads fpInterfaces.xml from the assembly's folder and reads the progId attribute of the
    ''' class element under each named interface. Any failure (missing file, missing node giving a
    ''' null element) lands in the Catch, which reports the error and closes the form.
    ''' </summary>
    Private Sub getProgId()
        Dim element1 As Xml.XmlElement
        Dim element2 As Xml.XmlElement
        Dim element3 As Xml.XmlElement
        Try
            Dim doc As New Xml.XmlDocument
            Dim path As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            Console.WriteLine(path)
            path = System.IO.Path.GetDirectoryName(path)
            Console.WriteLine(path)
            doc.Load(path + "\\fpInterfaces.xml")
            element3 = doc.SelectSingleNode("interfaces")
            ' The XPath is absolute, so it searches from the document root even though it is
            ' called on the interfaces element.
            element2 = element3.SelectSingleNode("/interfaces/interface[@name ='IFpDriver']/class")
            sProgId = element2.GetAttribute("progId")


            element1 = element3.SelectSingleNode("/interfaces/interface[@name ='IFpApp']/class")
            sProgId1 = element1.GetAttribute("progId")

        Catch ex As Exception
            MsgBox(ResourceControl.loadResString("R45500", "错误:") + ex.Message() + ResourceControl.loadResString("R45501", " position:") + System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Each public helper below marshals one UI change onto the form's thread with Control.Invoke,
    ''' which blocks the calling worker until the change is applied. When the UI thread calls a
    ''' helper itself, Invoke runs the delegate directly, so Load and the click handlers use the
    ''' same helpers.
    ''' </summary>
    Delegate Sub showMsg(ByVal sMsg As String)
    Friend Sub changeLabel1(ByVal sMsg As String)
        ' After cancel or close has set DialogResult to Cancel, the helpers do nothing, so a
        ' worker that is still finishing does not Invoke into a form that is closing.
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New showMsg(AddressOf change1)
        Me.Invoke(d, New Object() {sMsg})
    End Sub
    Private Sub change1(ByVal sMsg As String)
        Me.Label1.Text = sMsg
    End Sub
    Friend Sub changeLabel2(ByVal sMsg As String)
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New showMsg(AddressOf change2)
        Me.Invoke(d, New Object() {sMsg})
    End Sub
    Private Sub change2(ByVal sMsg As String)
        Me.Label2.Text = sMsg
    End Sub

    Delegate Sub setColor(ByVal color As Color)
    Friend Sub changeLabelColor1(ByVal color As Color)
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New setColor(AddressOf changeColor1)
        Me.Invoke(d, New Object() {color})
    End Sub

    Private Sub changeColor1(ByVal color As Color)
        Me.Label1.ForeColor = color
    End Sub

    Friend Sub changeLabelColor2(ByVal color As Color)
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New setColor(AddressOf changeColor2)
        Me.Invoke(d, New Object() {color})
    End Sub
    Private Sub changeColor2(ByVal color As Color)
        Me.Label2.ForeColor = color
    End Sub

    Delegate Sub setButton(ByVal enable As Boolean)
    Friend Sub setCmdMain(ByVal enable As Boolean)
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New setButton(AddressOf setButtonCmdMain)
        Me.Invoke(d, New Object() {enable})
    End Sub

    Private Sub setButtonCmdMain(ByVal enable As Boolean)
        Me.cmdMain.Enabled = enable
    End Sub

    Friend Sub setCmdSnd(ByVal enable As Boolean)
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New setButton(AddressOf setButtonCmdSnd)
        Me.Invoke(d, New Object() {enable})
    End Sub
    Private Sub setButtonCmdSnd(ByVal enable As Boolean)
        Me.cmdSnd.Enabled = enable
    End Sub

    Friend Sub setCmdTest(ByVal enable As Boolean)
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New setButton(AddressOf setButtonCmdTest)
        Me.Invoke(d, New Object() {enable})
    End Sub
    Private Sub setButtonCmdTest(ByVal enable As Boolean)
        Me.cmdTest.Enabled = enable
    End Sub

    Friend Sub setCmdReGather(ByVal enable As Boolean)
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New setButton(AddressOf setButtonCmdReGather)
        Me.Invoke(d, New Object() {enable})
    End Sub
    Private Sub setButtonCmdReGather(ByVal enable As Boolean)
        Me.cmdReGather.Enabled = enable
    End Sub

    Friend Sub setCmdOk(ByVal enable As Boolean)
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New setButton(AddressOf setButtonCmdOk)
        Me.Invoke(d, New Object() {enable})
    End Sub
    Private Sub setButtonCmdOk(ByVal enable As Boolean)
        Me.cmdOk.Enabled = enable
    End Sub

    Friend Sub setCmdCancel(ByVal enable As Boolean)
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New setButton(AddressOf setButtonCmdCancel)
        Me.Invoke(d, New Object() {enable})
    End Sub
    Private Sub setButtonCmdCancel(ByVal enable As Boolean)
        Me.cmdCancel.Enabled = enable
    End Sub

    ''' <summary>
    ''' Same pattern as the label and button helpers, used by showPicture to repaint after a new
    ''' fingerprint image is set.
    ''' </summary>
    Delegate Sub rePictureBox()
    Friend Sub refreshPictureBox()
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Dim d As New rePictureBox(AddressOf refreshPicture)
        Me.Invoke(d)
    End Sub
    Private Sub refreshPicture()
        Me.PictureBox1.Refresh()
    End Sub

    ''' <summary>
    ''' Returns the fixed path of the scratch bitmap next to the assembly. SaveFpImageToFile writes
    ''' each captured image there, and showPicture loads and then deletes it.
    ''' </summary>
    Private Function getPicturePath() As String
        getPicturePath = Nothing
        Dim path As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        Console.WriteLine(path)
        path = System.IO.Path.GetDirectoryName(path)
        Console.WriteLine(path)
        path += "\fingerImage.bmp"
        getPicturePath = path
    End Function

    ''' <summary>
    ''' Sets up the dialog: all action buttons start disabled and are enabled only if both ProgIDs
    ''' resolve, the device binds and GetSize has run. Any early Return leaves only Cancel usable.
    ''' </summary>
    Private Sub frmGatherFpTmpl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ResourceControl.LoadResStrings(Me, True)

            If Title <> "" Then Me.Text = Title

            Me.cmdMain.Enabled = False
            Me.cmdSnd.Enabled = False
            Me.cmdTest.Enabled = False
            Me.cmdReGather.Enabled = False
            Me.cmdOk.Enabled = False
            getProgId()

            picturePath = getPicturePath()

            ' getProgId may already have closed the form on error; an empty ProgID means there is
            ' nothing to create, so the buttons stay disabled.
            If sProgId = "" Or sProgId1 = "" Then Return

            Dim fpDriver As IESFpDriver
            fpDriver = CreateObject(sProgId)

            ' A BindDevice result of 0 is treated as no scanner attached: the red prompt is shown
            ' and capture stays disabled.
            If fpDriver.BindDevice() = 0 Then
                Me.Label1.ForeColor = Color.Red
                Me.changeLabel1(ResourceControl.loadResString("R45502", "未检测到指纹仪接入,请连接好指纹仪!"))
                Me.changeLabel2("")
                Return
            Else
                changeLabel1(ResourceControl.loadResString("R45503", "指纹仪连接成功，请点击[采集主用手指]按钮"))
                Me.Label2.ForeColor = Color.Blue
            End If

            Dim esfpapp As IESFpApp
            esfpapp = CreateObject(sProgId1)
            ' The three size fields must be set before either capture button is enabled, because
            ' the worker threads allocate their buffers from them.
            esfpapp.GetSize(imageX, imageY, templateSize)

            Me.cmdMain.Enabled = True
            Me.cmdSnd.Enabled = True
        Catch ex As Exception
            MsgBox(ResourceControl.loadResString("R45500", "错误:") + ex.Message() + ResourceControl.loadResString("R45501", " position:") + System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Whenever the form closes, DialogResult is forced to Cancel, which silences the Invoke
    ''' helpers for any running worker. If a read is in progress (cmdReGather enabled), the driver
    ''' is asked to cancel it.
    ''' </summary>
    Private Sub frmGatherFpTmpl_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

            If Me.cmdReGather.Enabled Then
                Dim ret As Integer = 0
                Dim fpDriver As IESFpDriver
                fpDriver = CreateObject(sProgId)
                fpDriver.CancelReadFpImage()
            End If
            thread1 = Nothing
            thread2 = Nothing
            thread3 = Nothing
        Catch ex As Exception
            MsgBox(ResourceControl.loadResString("R45500", "错误:") + ex.Message() + ResourceControl.loadResString("R45501", " position:") + System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub

    ''' <summary>
    ''' Starts the main-finger capture on a new thread and then sets the starting prompts. The
    ''' worker's first setCmd call uses Invoke and waits until this handler returns, so the worker's
    ''' button updates run after these label changes.
    ''' </summary>
    Private Sub cmdMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMain.Click
        PictureBox1.Image = Nothing
        Dim thread As New System.Threading.Thread(AddressOf getMainFpTemplate)
        thread.Start()
        Me.Label1.ForeColor = Color.Black
        Me.Label2.ForeColor = Color.Blue
        Me.changeLabel1(ResourceControl.loadResString("R45504", "正在采集主用手指..."))
        Me.changeLabel2(ResourceControl.loadResString("R45505", "请按第1次手指..."))
    End Sub

    Private Sub cmdSnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSnd.Click
        PictureBox1.Image = Nothing
        Dim thread As New System.Threading.Thread(AddressOf getSndFpTemplate)
        thread.Start()
        Me.Label1.ForeColor = Color.Black
        Me.Label2.ForeColor = Color.Blue
        Me.changeLabel1(ResourceControl.loadResString("R45508", "正在采集备用手指..."))
        Me.changeLabel2(ResourceControl.loadResString("R45505", "请按第1次手指..."))
    End Sub

    ''' <summary>
    ''' Worker for the main finger. It reads three images, saves and shows each one, and extracts
    ''' one feature per image; GetFpFeatureFromImage must return 1 before the next press is
    ''' requested. The three features are merged into a single template. Failure at any step shows a
    ''' red prompt and skips the rest. The buttons are restored in every path that does not throw.
    ''' </summary>
    Private Sub getMainFpTemplate()
        Try
            setCmdMain(False)
            setCmdSnd(False)
            setCmdOk(False)
            setCmdTest(False)
            ' cmdReGather enabled is the "read in progress" marker that FormClosing,
            ' cmdCancel_Click and cmdReGather_Click check before cancelling the driver read.
            setCmdReGather(True)

            ' A VB array bound is the upper index, so this buffer holds imageX*imageY+1 bytes;
            ' getFpImage replaces it with its own freshly allocated buffer of the same size.
            Dim imageData(imageX * imageY) As Byte

            ' Each feature buffer has upper bound templateSize+1, giving templateSize+2 bytes. For
            ' example, with templateSize 512 each holds 514 bytes.
            Dim template11(templateSize + 1) As Byte
            Dim template12(templateSize + 1) As Byte
            Dim template13(templateSize + 1) As Byte
            ' Sized to hold exactly three feature buffers back to back: with templateSize 512 the
            ' upper bound is 514*3-1 = 1541, so 1542 bytes, and the copies below land at offsets
            ' 0, 514 and 1028.
            Dim template1((templateSize + 2) * 3 - 1) As Byte
            Dim template(templateSize + 1) As Byte

            ' getFpImage returns 0 on success; -1 is reported as a device connection failure, and
            ' any other non-zero value gets the generic retry prompt.
            Dim ret As Integer = getFpImage(imageData)
            If ret <> 0 Then
                Me.changeLabelColor2(Color.Red)
                changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                ' The generic failure text was just set; for -1 it is overwritten with the
                ' connection message.
                If ret = -1 Then
                    changeLabel2(ResourceControl.loadResString("R45511", "连接指纹仪设备失败"))
                    changeLabel1(ResourceControl.loadResString("R45512", "请检查指纹仪连接..."))
                End If
            Else
                Dim esfpapp As IESFpApp
                esfpapp = CreateObject(sProgId1)
                esfpapp.SaveFpImageToFile(imageData, picturePath)
                showPicture()
                ' Each image is written to the scratch file and displayed before feature
                ' extraction, so the user sees every press even if extraction fails.
                ret = esfpapp.GetFpFeatureFromImage(imageData, template11)
                If ret = 1 Then
                    Me.changeLabel2(ResourceControl.loadResString("R45506", "请按第2次手指..."))

                    ret = getFpImage(imageData)
                    If ret <> 0 Then
                        Me.changeLabelColor2(Color.Red)
                        changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                        changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                    Else
                        esfpapp = CreateObject(sProgId1)
                        esfpapp.SaveFpImageToFile(imageData, picturePath)
                        showPicture()
                        ret = esfpapp.GetFpFeatureFromImage(imageData, template12)
                        If ret = 1 Then
                            Me.changeLabel2(ResourceControl.loadResString("R45507", "请按第3次手指..."))

                            ret = getFpImage(imageData)
                            If ret <> 0 Then
                                Me.changeLabelColor2(Color.Red)
                                changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                                changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                            Else
                                esfpapp = CreateObject(sProgId1)
                                esfpapp.SaveFpImageToFile(imageData, picturePath)
                                showPicture()
                                ret = esfpapp.GetFpFeatureFromImage(imageData, template13)
                                If ret = 1 Then
                                    ' Features are concatenated in press order; each offset is the
                                    ' full length of the preceding buffers, padding bytes
                                    ' included.
                                    template11.CopyTo(template1, 0)
                                    template12.CopyTo(template1, template11.Length)
                                    template13.CopyTo(template1, template11.Length + template12.Length)

                                    ' GetFpTemplate merges the three concatenated features into
                                    ' one template; a positive return means success.
                                    ret = esfpapp.GetFpTemplate(template1, template)
                                    If ret > 0 Then
                                        changeLabel1(ResourceControl.loadResString("R45513", "采集指纹成功"))
                                        changeLabel2(ResourceControl.loadResString("R45513", "采集指纹成功"))
                                        ' The template is kept as a Base64 string. testTemplates
                                        ' decodes it back, so both conversions must change together.
                                        m_sMainFpTemplate1 = Convert.ToBase64String(template)
                                    Else
                                        changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                                        changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                                    End If
                                Else
                                    Me.changeLabelColor2(Color.Red)
                                    changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                                    changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                                End If
                            End If
                        Else
                            Me.changeLabelColor2(Color.Red)
                            Me.changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                            Me.changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                        End If
                    End If
                Else
                    Me.changeLabelColor2(Color.Red)
                    Me.changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                    Me.changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                End If
            End If

            ' Main and backup capture are re-enabled whatever the outcome, and the
            ' read-in-progress marker is cleared. OK and Test are enabled only once a main
            ' template exists, so a failed retry after an earlier success still allows OK with the
            ' earlier template.
            setCmdMain(True)
            setCmdSnd(True)
            setCmdReGather(False)
            If m_sMainFpTemplate1 <> "" Then
                setCmdOk(True)
                setCmdTest(True)
            End If
            thread1 = Nothing
        Catch ex As Exception
            MsgBox(ResourceControl.loadResString("R45500", "错误:") + ex.Message() + ResourceControl.loadResString("R45501", " position:") + System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Worker for the backup finger. Its flow and buffer layout are the same as
    ''' getMainFpTemplate's: three presses, three features, one merged template. The result goes to
    ''' m_sSndFpTemplate1.
    ''' </summary>
    Private Sub getSndFpTemplate()
        Try
            setCmdMain(False)
            setCmdSnd(False)
            setCmdOk(False)
            setCmdTest(False)
            setCmdReGather(True)

            Dim imageData(imageX * imageY) As Byte

            Dim template21(templateSize + 1) As Byte
            Dim template22(templateSize + 1) As Byte
            Dim template23(templateSize + 1) As Byte
            Dim template2((templateSize + 2) * 3 - 1) As Byte
            Dim template(templateSize + 1) As Byte

            Dim ret As Integer = getFpImage(imageData)
            If ret <> 0 Then
                Me.changeLabelColor2(Color.Red)
                changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                If ret = -1 Then
                    changeLabel2(ResourceControl.loadResString("R45511", "连接指纹仪设备失败"))
                    changeLabel1(ResourceControl.loadResString("R45512", "请检查指纹仪连接..."))
                End If
            Else
                Dim esfpapp As IESFpApp
                esfpapp = CreateObject(sProgId1)
                esfpapp.SaveFpImageToFile(imageData, picturePath)
                showPicture()
                ret = esfpapp.GetFpFeatureFromImage(imageData, template21)
                If ret = 1 Then
                    Me.changeLabel2(ResourceControl.loadResString("R45506", "请按第2次手指..."))

                    ret = getFpImage(imageData)
                    If ret <> 0 Then
                        Me.changeLabelColor2(Color.Red)
                        changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                        changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                    Else
                        esfpapp = CreateObject(sProgId1)
                        esfpapp.SaveFpImageToFile(imageData, picturePath)
                        showPicture()
                        ret = esfpapp.GetFpFeatureFromImage(imageData, template22)
                        If ret = 1 Then
                            Me.changeLabel2(ResourceControl.loadResString("R45507", "请按第3次手指..."))

                            ret = getFpImage(imageData)
                            If ret <> 0 Then
                                Me.changeLabelColor2(Color.Red)
                                changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                                changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                            Else
                                esfpapp = CreateObject(sProgId1)
                                esfpapp.SaveFpImageToFile(imageData, picturePath)
                                showPicture()
                                ret = esfpapp.GetFpFeatureFromImage(imageData, template23)
                                If ret = 1 Then
                                    template21.CopyTo(template2, 0)
                                    template22.CopyTo(template2, template21.Length)
                                    template23.CopyTo(template2, template21.Length + template22.Length)

                                    ret = esfpapp.GetFpTemplate(template2, template)
                                    If ret > 0 Then
                                        changeLabel1(ResourceControl.loadResString("R45513", "采集指纹成功"))
                                        changeLabel2(ResourceControl.loadResString("R45513", "采集指纹成功"))
                                        m_sSndFpTemplate1 = Convert.ToBase64String(template)
                                    Else
                                        changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                                        changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                                    End If
                                Else
                                    Me.changeLabelColor2(Color.Red)
                                    changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                                    changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                                End If
                            End If
                        Else
                            Me.changeLabelColor2(Color.Red)
                            Me.changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                            Me.changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                        End If
                    End If
                Else
                    Me.changeLabelColor2(Color.Red)
                    Me.changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                    Me.changeLabel1(ResourceControl.loadResString("R45510", "请重新采集..."))
                End If
            End If

            setCmdMain(True)
            setCmdSnd(True)
            setCmdReGather(False)
            If m_sMainFpTemplate1 <> "" Then
                setCmdOk(True)
                setCmdTest(True)
            End If
            thread2 = Nothing
        Catch ex As Exception
            MsgBox(ResourceControl.loadResString("R45500", "错误:") + ex.Message() + ResourceControl.loadResString("R45501", " position:") + System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one image from the scanner into a new buffer of imageX*imageY+1 bytes and hands that
    ''' buffer back through the ByRef parameter, replacing the caller's array. The driver's return
    ''' code is returned unchanged. ReadFpImage blocks until a finger is read or CancelReadFpImage
    ''' is called.
    ''' </summary>
    Private Function getFpImage(ByRef data() As Byte) As Integer
        ' Assigning Nothing to an Integer result gives 0, so the result is 0 until ReadFpImage's
        ' code is stored.
        getFpImage = Nothing

        Dim image(imageX * imageY) As Byte
        Dim fpDriver As IESFpDriver
        fpDriver = CreateObject(sProgId)
        getFpImage = fpDriver.ReadFpImage(image)

        data = image
    End Function

    ''' <summary>
    ''' Shows the scratch image and removes the file. Image.FromFile keeps the file locked while the
    ''' image is alive, so the pixels are copied into a new Bitmap and the original is disposed
    ''' before the file is deleted.
    ''' </summary>
    Private Sub showPicture()
        Try
            Dim f As System.Drawing.Image = System.Drawing.Image.FromFile(picturePath)
            Dim bm As New Bitmap(f)
            f.Dispose()
            ' The copied bitmap is handed to the PictureBox on the UI thread. The Cancel check
            ' mirrors the helpers' guard so no Invoke is made while the form is closing.
            If Me.DialogResult <> Windows.Forms.DialogResult.Cancel Then Me.Invoke(New rePictureBox(Sub() Me.PictureBox1.Image = bm))
            refreshPictureBox()

            ' The next capture writes to the same path, so the file only ever exists between
            ' SaveFpImageToFile and this delete.
            System.IO.File.Delete(picturePath)
        Catch ex As Exception
            MsgBox(ResourceControl.loadResString("R45500", "错误:") + ex.Message() + ResourceControl.loadResString("R45501", " position:") + System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Test needs a main template; the button is also enabled only after one has been captured.
    ''' </summary>
    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        If m_sMainFpTemplate1 = "" Then Return
        PictureBox1.Image = Nothing
        Dim thread As New System.Threading.Thread(AddressOf testTemplates)
        thread.Start()
        Me.Label1.ForeColor = Color.Black
        Me.Label2.ForeColor = Color.Blue
        Me.changeLabel1(ResourceControl.loadResString("R45514", "正在测试采集后的模板..."))
        Me.changeLabel2(ResourceControl.loadResString("R45515", "请按下手指然后松开"))
    End Sub

    ''' <summary>
    ''' Worker that checks one fresh press against the stored templates. Both Base64 strings are
    ''' decoded, a single image is read and turned into a feature, and the feature is matched
    ''' against the main template followed by the backup. A non-negative match result counts as
    ''' success.
    ''' </summary>
    Private Sub testTemplates()
        Try
            setCmdMain(False)
            setCmdSnd(False)
            setCmdTest(False)
            setCmdOk(False)
            setCmdReGather(True)

            Dim template1(templateSize) As Byte
            Dim template00(templateSize) As Byte
            Dim imageData(imageX * imageY) As Byte
            Dim feature(templateSize) As Byte
            Dim template() As Byte
            Dim ret As Integer = 0

            ' FromBase64String returns new arrays, so the sizes allocated above are replaced by
            ' the decoded lengths.
            template1 = Convert.FromBase64String(m_sMainFpTemplate1)
            template00 = Convert.FromBase64String(m_sSndFpTemplate1)

            ret = getFpImage(imageData)
            If ret <> 0 Then
                Me.changeLabelColor2(Color.Red)
                changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                changeLabel1(ResourceControl.loadResString("R45516", "请重新测试..."))
                If ret = -1 Then
                    Me.changeLabelColor2(Color.Red)
                    changeLabel2(ResourceControl.loadResString("R45511", "连接指纹仪设备失败"))
                    changeLabel1(ResourceControl.loadResString("R45512", "请检查指纹仪连接..."))
                End If
            Else
                Dim esfpapp As IESFpApp
                esfpapp = CreateObject(sProgId1)
                esfpapp.SaveFpImageToFile(imageData, picturePath)
                showPicture()
                ret = esfpapp.GetFpFeatureFromImage(imageData, feature)
                If ret = 1 Then
                    ' The main template is copied first and the backup immediately after it, so
                    ' the two sit back to back in the order MatchFpFeatures is told to scan.
                    ReDim template(template1.Length + template00.Length)
                    template1.CopyTo(template, 0)
                    template00.CopyTo(template, template1.Length)
                    ' The count tells MatchFpFeatures how many templates are in the buffer: 1 when
                    ' no backup has been captured, 2 when it has.
                    If m_sSndFpTemplate1 = "" Then
                        ret = esfpapp.MatchFpFeatures(template, 1, feature)
                    Else
                        ret = esfpapp.MatchFpFeatures(template, 2, feature)
                    End If

                    If ret >= 0 Then
                        Me.changeLabel2(ResourceControl.loadResString("R45517", "比对成功"))
                        changeLabel1(ResourceControl.loadResString("R45517", "比对成功"))
                    Else
                        changeLabelColor2(Color.Red)
                        Me.changeLabel2(ResourceControl.loadResString("R45518", "比对失败"))
                        changeLabel1(ResourceControl.loadResString("R45518", "比对失败"))
                    End If
                Else
                    Me.changeLabelColor2(Color.Red)
                    changeLabel2(ResourceControl.loadResString("R45509", "采集指纹失败"))
                    changeLabel1(ResourceControl.loadResString("R45516", "请重新测试..."))
                End If
            End If

            ' After a test all actions are re-enabled, OK and Test included, since a main template
            ' existed for the test to start.
            setCmdMain(True)
            setCmdSnd(True)
            setCmdTest(True)
            setCmdOk(True)
            setCmdReGather(False)
            thread3 = Nothing
        Catch ex As Exception
            MsgBox(ResourceControl.loadResString("R45500", "错误:") + ex.Message() + ResourceControl.loadResString("R45501", " position:") + System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Publishes the working templates and sets m_OK. Close then runs FormClosing, which forces
    ''' DialogResult to Cancel, so m_OK and the filled public fields are what show the caller that
    ''' the capture was accepted.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        m_sMainFpTemplate = m_sMainFpTemplate1
        m_sSndFpTemplate = m_sSndFpTemplate1
        m_OK = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Marks the dialog as cancelled before anything else so the worker's Invoke helpers stop, then
    ''' aborts any read in progress and closes. The public template fields and m_OK are left
    ''' untouched.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

            If Me.cmdReGather.Enabled Then
                Dim ret As Integer = 0
                Dim fpDriver As IESFpDriver
                fpDriver = CreateObject(sProgId)
                fpDriver.CancelReadFpImage()
            End If
            thread1 = Nothing
            thread2 = Nothing
            thread3 = Nothing
            Me.Close()
        Catch ex As Exception
            MsgBox(ResourceControl.loadResString("R45500", "错误:") + ex.Message() + ResourceControl.loadResString("R45501", " position:") + System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Aborts the current capture or test by cancelling the driver's pending read; the worker then
    ''' continues with whatever code ReadFpImage returns and restores the buttons itself. The
    ''' picture is cleared so the next attempt starts blank.
    ''' </summary>
    Private Sub cmdReGather_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReGather.Click
        PictureBox1.Image = Nothing
        Dim ret As Integer = 0
        Dim fpDriver As IESFpDriver
        fpDriver = CreateObject(sProgId)
        fpDriver.CancelReadFpImage()
        thread1 = Nothing
        thread2 = Nothing
        thread3 = Nothing
    End Sub
End Class
