Namespace Global.ESWeb10.Resources
    ''' <summary>
    ''' The texts of res.resx, in the culture of the request (ESBasePage sets it), by name.
    ''' </summary>
    Public Class res
        Private Shared resourceMan As System.Resources.ResourceManager

        Public Shared ReadOnly Property ResourceManager As System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New System.Resources.ResourceManager("ESWeb10.Resources.res", GetType(res).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Public Shared ReadOnly Property S00003 As String
            Get
                Return ResourceManager.GetString("S00003")
            End Get
        End Property

        Public Shared ReadOnly Property S00020 As String
            Get
                Return ResourceManager.GetString("S00020")
            End Get
        End Property

        Public Shared ReadOnly Property S00022 As String
            Get
                Return ResourceManager.GetString("S00022")
            End Get
        End Property

        Public Shared ReadOnly Property S00023 As String
            Get
                Return ResourceManager.GetString("S00023")
            End Get
        End Property

        Public Shared ReadOnly Property S00026 As String
            Get
                Return ResourceManager.GetString("S00026")
            End Get
        End Property

        Public Shared ReadOnly Property S00046 As String
            Get
                Return ResourceManager.GetString("S00046")
            End Get
        End Property

        Public Shared ReadOnly Property S00047 As String
            Get
                Return ResourceManager.GetString("S00047")
            End Get
        End Property

        Public Shared ReadOnly Property S00048 As String
            Get
                Return ResourceManager.GetString("S00048")
            End Get
        End Property

        Public Shared ReadOnly Property S00050 As String
            Get
                Return ResourceManager.GetString("S00050")
            End Get
        End Property

        Public Shared ReadOnly Property S00051 As String
            Get
                Return ResourceManager.GetString("S00051")
            End Get
        End Property

        Public Shared ReadOnly Property S00052 As String
            Get
                Return ResourceManager.GetString("S00052")
            End Get
        End Property

        Public Shared ReadOnly Property S00073 As String
            Get
                Return ResourceManager.GetString("S00073")
            End Get
        End Property

        Public Shared ReadOnly Property S00086 As String
            Get
                Return ResourceManager.GetString("S00086")
            End Get
        End Property

        Public Shared ReadOnly Property S00087 As String
            Get
                Return ResourceManager.GetString("S00087")
            End Get
        End Property

        Public Shared ReadOnly Property S00089 As String
            Get
                Return ResourceManager.GetString("S00089")
            End Get
        End Property

        Public Shared ReadOnly Property S00091 As String
            Get
                Return ResourceManager.GetString("S00091")
            End Get
        End Property

        Public Shared ReadOnly Property S00092 As String
            Get
                Return ResourceManager.GetString("S00092")
            End Get
        End Property

        Public Shared ReadOnly Property S00147 As String
            Get
                Return ResourceManager.GetString("S00147")
            End Get
        End Property

        Public Shared ReadOnly Property S00149 As String
            Get
                Return ResourceManager.GetString("S00149")
            End Get
        End Property

        Public Shared ReadOnly Property S00186 As String
            Get
                Return ResourceManager.GetString("S00186")
            End Get
        End Property

        Public Shared ReadOnly Property S00187 As String
            Get
                Return ResourceManager.GetString("S00187")
            End Get
        End Property

        Public Shared ReadOnly Property S00188 As String
            Get
                Return ResourceManager.GetString("S00188")
            End Get
        End Property

        Public Shared ReadOnly Property S00210 As String
            Get
                Return ResourceManager.GetString("S00210")
            End Get
        End Property

        Public Shared ReadOnly Property S00211 As String
            Get
                Return ResourceManager.GetString("S00211")
            End Get
        End Property

        Public Shared ReadOnly Property S00213 As String
            Get
                Return ResourceManager.GetString("S00213")
            End Get
        End Property

        Public Shared ReadOnly Property S00272 As String
            Get
                Return ResourceManager.GetString("S00272")
            End Get
        End Property

        Public Shared ReadOnly Property S00274 As String
            Get
                Return ResourceManager.GetString("S00274")
            End Get
        End Property

        Public Shared ReadOnly Property S00285 As String
            Get
                Return ResourceManager.GetString("S00285")
            End Get
        End Property

        Public Shared ReadOnly Property S00286 As String
            Get
                Return ResourceManager.GetString("S00286")
            End Get
        End Property

        Public Shared ReadOnly Property S00287 As String
            Get
                Return ResourceManager.GetString("S00287")
            End Get
        End Property

        Public Shared ReadOnly Property S00289 As String
            Get
                Return ResourceManager.GetString("S00289")
            End Get
        End Property

        Public Shared ReadOnly Property S00290 As String
            Get
                Return ResourceManager.GetString("S00290")
            End Get
        End Property

        Public Shared ReadOnly Property S00304 As String
            Get
                Return ResourceManager.GetString("S00304")
            End Get
        End Property

        Public Shared ReadOnly Property S00305 As String
            Get
                Return ResourceManager.GetString("S00305")
            End Get
        End Property

        Public Shared ReadOnly Property S00306 As String
            Get
                Return ResourceManager.GetString("S00306")
            End Get
        End Property

        Public Shared ReadOnly Property S00307 As String
            Get
                Return ResourceManager.GetString("S00307")
            End Get
        End Property

        Public Shared ReadOnly Property S00311 As String
            Get
                Return ResourceManager.GetString("S00311")
            End Get
        End Property

        Public Shared ReadOnly Property S00316 As String
            Get
                Return ResourceManager.GetString("S00316")
            End Get
        End Property

        Public Shared ReadOnly Property S00317 As String
            Get
                Return ResourceManager.GetString("S00317")
            End Get
        End Property

        Public Shared ReadOnly Property S00348 As String
            Get
                Return ResourceManager.GetString("S00348")
            End Get
        End Property

        Public Shared ReadOnly Property S00636 As String
            Get
                Return ResourceManager.GetString("S00636")
            End Get
        End Property

        Public Shared ReadOnly Property S00637 As String
            Get
                Return ResourceManager.GetString("S00637")
            End Get
        End Property

        Public Shared ReadOnly Property S00643 As String
            Get
                Return ResourceManager.GetString("S00643")
            End Get
        End Property

        Public Shared ReadOnly Property S00644 As String
            Get
                Return ResourceManager.GetString("S00644")
            End Get
        End Property

        Public Shared ReadOnly Property S01020 As String
            Get
                Return ResourceManager.GetString("S01020")
            End Get
        End Property

        Public Shared ReadOnly Property S01038 As String
            Get
                Return ResourceManager.GetString("S01038")
            End Get
        End Property

        Public Shared ReadOnly Property S01039 As String
            Get
                Return ResourceManager.GetString("S01039")
            End Get
        End Property

        Public Shared ReadOnly Property S01040 As String
            Get
                Return ResourceManager.GetString("S01040")
            End Get
        End Property

        Public Shared ReadOnly Property S01041 As String
            Get
                Return ResourceManager.GetString("S01041")
            End Get
        End Property

        Public Shared ReadOnly Property S24575 As String
            Get
                Return ResourceManager.GetString("S24575")
            End Get
        End Property

        Public Shared ReadOnly Property S24576 As String
            Get
                Return ResourceManager.GetString("S24576")
            End Get
        End Property

        Public Shared ReadOnly Property S24577 As String
            Get
                Return ResourceManager.GetString("S24577")
            End Get
        End Property
        Public Shared ReadOnly Property S00183 As String
            Get
                Return ResourceManager.GetString("S00183")
            End Get
        End Property

        Public Shared ReadOnly Property S00297 As String
            Get
                Return ResourceManager.GetString("S00297")
            End Get
        End Property

        Public Shared ReadOnly Property S00298 As String
            Get
                Return ResourceManager.GetString("S00298")
            End Get
        End Property

        Public Shared ReadOnly Property S00299 As String
            Get
                Return ResourceManager.GetString("S00299")
            End Get
        End Property

        Public Shared ReadOnly Property S00300 As String
            Get
                Return ResourceManager.GetString("S00300")
            End Get
        End Property

        Public Shared ReadOnly Property S00301 As String
            Get
                Return ResourceManager.GetString("S00301")
            End Get
        End Property

        Public Shared ReadOnly Property S00303 As String
            Get
                Return ResourceManager.GetString("S00303")
            End Get
        End Property

        Public Shared ReadOnly Property S00310 As String
            Get
                Return ResourceManager.GetString("S00310")
            End Get
        End Property

        Public Shared ReadOnly Property S00190 As String
            Get
                Return ResourceManager.GetString("S00190")
            End Get
        End Property
        Public Shared ReadOnly Property S01048 As String
            Get
                Return ResourceManager.GetString("S01048")
            End Get
        End Property

        Public Shared ReadOnly Property S01044 As String
            Get
                Return ResourceManager.GetString("S01044")
            End Get
        End Property

        Public Shared ReadOnly Property S01045 As String
            Get
                Return ResourceManager.GetString("S01045")
            End Get
        End Property

        Public Shared ReadOnly Property S01049 As String
            Get
                Return ResourceManager.GetString("S01049")
            End Get
        End Property

        Public Shared ReadOnly Property S01050 As String
            Get
                Return ResourceManager.GetString("S01050")
            End Get
        End Property
        Public Shared ReadOnly Property S00353 As String
            Get
                Return ResourceManager.GetString("S00353")
            End Get
        End Property

        Public Shared ReadOnly Property S00354 As String
            Get
                Return ResourceManager.GetString("S00354")
            End Get
        End Property

        Public Shared ReadOnly Property S00355 As String
            Get
                Return ResourceManager.GetString("S00355")
            End Get
        End Property

        Public Shared ReadOnly Property S00356 As String
            Get
                Return ResourceManager.GetString("S00356")
            End Get
        End Property

        Public Shared ReadOnly Property S00357 As String
            Get
                Return ResourceManager.GetString("S00357")
            End Get
        End Property

        Public Shared ReadOnly Property S00360 As String
            Get
                Return ResourceManager.GetString("S00360")
            End Get
        End Property
        Public Shared ReadOnly Property S00191 As String
            Get
                Return ResourceManager.GetString("S00191")
            End Get
        End Property

        Public Shared ReadOnly Property S00192 As String
            Get
                Return ResourceManager.GetString("S00192")
            End Get
        End Property

        Public Shared ReadOnly Property S00193 As String
            Get
                Return ResourceManager.GetString("S00193")
            End Get
        End Property

        Public Shared ReadOnly Property S00194 As String
            Get
                Return ResourceManager.GetString("S00194")
            End Get
        End Property

        Public Shared ReadOnly Property S02006 As String
            Get
                Return ResourceManager.GetString("S02006")
            End Get
        End Property

        Public Shared ReadOnly Property S00098 As String
            Get
                Return ResourceManager.GetString("S00098")
            End Get
        End Property
    End Class
End Namespace
