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

        Public Shared ReadOnly Property S00149 As String
            Get
                Return ResourceManager.GetString("S00149")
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

        Public Shared ReadOnly Property S24575 As String
            Get
                Return ResourceManager.GetString("S24575")
            End Get
        End Property
    End Class
End Namespace
