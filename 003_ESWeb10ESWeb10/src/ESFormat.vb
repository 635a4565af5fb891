Imports System.Xml

''' <summary>
''' The number formats of a template's cell styles (WebContent/sts: &lt;st i nf/&gt;, nf a .NET number format), as the
''' chart labels show values.
''' </summary>
Public Class ESFormat
    Private ReadOnly m_nf As New Dictionary(Of String, String)

    Public Sub New(ByVal sts As XmlNode)
        For Each st As XmlElement In sts.SelectNodes("st")
            m_nf(st.GetAttribute("i")) = st.GetAttribute("nf")
        Next
    End Sub

    ''' <summary>Value v in the number format of style st (general when the style has none).</summary>
    Public Function Text(ByVal st As String, ByVal v As Double) As String
        Return v.ToString(If(m_nf.ContainsKey(st) AndAlso m_nf(st) <> "", m_nf(st), "G"))
    End Function
End Class
