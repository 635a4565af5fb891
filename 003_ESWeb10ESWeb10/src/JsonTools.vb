' Converts between JSON-like text and ArrayList or Hashtable structures. toJson walks ArrayList,
' Hashtable and objects of a type named Range recursively, quoting keys and non-integer values
' through toJSON_toString, which escapes them with toJSON_execTranslate. JSONto does the reverse:
' it strips the outer brackets, cuts the text into top-level items with getArgToken, and parses
' each item recursively, unescaping plain values with clearReg. Parsed scalars stay strings;
' nothing is turned back into a number or Boolean.
Imports System.Text
Imports System.Collections

Friend Class JsonTools

    ''' <summary>
    ''' Types are recognised by their lowercased type name, and anything other than the three
    ''' collection names is returned as its ToString. Hashtables become {key:value,...} and other
    ''' collections become [..,..]. The id flag puts a comma before every item except the first.
    ''' </summary>
    Public Shared Function toJson(ByVal arr As Object, Optional ByVal needESC As Boolean = True) As String
        Dim tp As String = arr.GetType.Name.ToLower
        Dim ite As IEnumerator
        Dim obj As Object
        Dim js As New StringBuilder

        '如果是数字型数据 则不必转换
        Dim s As String
        Dim isStringValue As Boolean
        Dim id As Long

        If tp = "arraylist" Or tp = "range" Or tp = "hashtable" Then
            ite = arr.GetEnumerator
        Else
            Return arr.ToString
        End If

        If tp = "hashtable" Then
            js.Append("{")
        Else
            js.Append("[")
        End If

        id = 0
        isStringValue = True

        Do While ite.MoveNext
            If id = 1 Then js.Append(",")
            id = 1

            obj = ite.Current
            Dim key As String

            If tp = "hashtable" Then
                key = obj.key
                obj = obj.value

                key = toJSON_toString(key, needESC)
                js.Append(key & ":")
            End If

            If obj.GetType.Name.ToLower = "arraylist" Or obj.GetType.Name.ToLower = "range" Or obj.GetType.Name.ToLower = "hashtable" Then
                js.Append(toJson(obj, needESC))
            Else
                ' Booleans are written as bare true or false, and types whose name starts with
                ' "int" (Int16, Int32, Int64) as bare digits. Everything else, Double included, is
                ' written as a quoted, escaped string.
                If obj.GetType.Name.ToLower = "boolean" Then
                    If CBool(obj) = True Then
                        s = "true"
                    Else
                        s = "false"
                    End If
                Else
                    s = obj.ToString
                    isStringValue = True
                    If obj.GetType.Name.ToLower.Substring(0, 3) = "int" Then
                        isStringValue = False
                    End If

                    If isStringValue Then
                        s = toJSON_toString(s, needESC)
                    End If
                End If

                js.Append(s)
            End If
        Loop

        If tp = "hashtable" Then
            js.Append("}")
        Else
            js.Append("]")
        End If

        Return js.ToString
    End Function

    '按json规定处理字符串(遍历可能有/“\”等,改为/“\\” ; /“"”改为/“\"”等)
    Private Shared Function toJSON_toString(ByVal s As String, ByVal needESC As Boolean) As String
        '这里不能用escape方法,该方法先转换如:"\n"为"\"再转为"%5";问题:ESCalculator同样的代码逻辑与客户端代码的执行结果不同)
        s = toJSON_execTranslate(s)

        ' With needESC the text is escaped a second time and wrapped in \" so it can sit inside
        ' another JSON string. For example, a"b becomes a\"b, then a\\\"b, giving \"a\\\"b\".
        If needESC Then
            s = toJSON_execTranslate(s)
            s = "\""" + s + "\"""
        Else
            s = """" + s + """"
        End If

        Return s
    End Function

    ''' <summary>
    ''' Backslashes are doubled first so that the backslashes added by the later replacements are
    ''' not doubled again; a tab becomes \t, not \\t.
    ''' </summary>
    Public Shared Function toJSON_execTranslate(ByVal s As String) As String
        s = s.Replace("\", "\\")
        'Replace crln
        s = s.Replace(vbCrLf, "\r\n")
        '换行
        s = s.Replace(vbLf, "\n")
        '行首
        s = s.Replace(vbCr, "\r")
        '退格
        s = s.Replace(Chr(8), "\b")
        '横向跳格
        s = s.Replace(vbTab, "\t")

        s = s.Replace("""", "\""")
        Return s
    End Function

    ''' <summary>
    ''' Text starting with [ becomes an ArrayList, and text starting with { becomes a Hashtable. The
    ''' first and last characters are dropped as the brackets, so the closing bracket must be the
    ''' last character. Other text is returned as it is when numeric, and otherwise unquoted and
    ''' unescaped.
    ''' </summary>
    Public Shared Function JSONto(ByVal source As String) As Object
        Dim isArray As Boolean = False
        Dim isHashtable As Boolean = False
        Dim rArr As Object, obj As Object, ht As Object

        If source.StartsWith("[") Then
            isArray = True
            ht = New ArrayList
        ElseIf source.StartsWith("{") Then
            isHashtable = True
            ht = New Hashtable
        Else
            '如果不是数组及Hashtable 再判断是否为数字型数据 否则不进行转换去引号处理
            If Not IsNumeric(source) Then
                source = ESCalculator.clearDblMarks(source, "")
                source = clearReg(source)    '去除正则式处理时加入的后缀
            End If
            Return source
        End If
        '数组/Hashtable类型则进行分解

        '去除各自处理所在的[]或{}
        source = source.Remove(source.Length - 1, 1)
        source = source.Remove(0, 1)

        '如果为空 则返回

        If source.Length = 0 Then Return ht
        ' getArgToken removes each item from source and sets source to Nothing after the last
        ' item, which ends the loop. A trailing comma yields one extra item parsed from an empty
        ' string.
        Do

            Dim s As String
            s = getArgToken(source)

            If isArray Then
                rArr = JSONto(s)
                ht.add(rArr)
            ElseIf isHashtable Then
                Dim key As String, value As String
                Dim j As Integer

                ' A pair is split at its first colon and the key loses its quotes. An item with no
                ' colon is stored under the key "", and a repeated key keeps its last value.
                j = s.IndexOf(":")
                If j < 0 Then
                    key = ""
                    value = s
                Else
                    key = s.Substring(0, j)
                    key = ESCalculator.clearDblMarks(key, "")
                    value = s.Substring(j + 1)
                End If

                obj = JSONto(value)
                If ht.ContainsKey(key) Then
                    ht.Item(key) = obj
                Else
                    ht.add(key, obj)
                End If
            End If
        Loop While Not source Is Nothing

        Return ht
    End Function

    ''' <summary>
    ''' Reverses toJSON_execTranslate. An escaped backslash is first parked as Chr(27), so that \\n
    ''' is read as a backslash followed by n rather than as a newline. The placeholder is turned
    ''' back into a single backslash at the end.
    ''' </summary>
    Public Shared Function clearReg(ByVal s As String) As String
        Dim sp As String = Chr(27)
        'Replace first
        s = s.Replace("\\", sp)
        '换行
        s = s.Replace("\n", vbLf)
        '行首
        s = s.Replace("\r", vbCr)
        '退格
        s = s.Replace("\b", Chr(8))
        '横向跳格
        s = s.Replace("\t", vbTab)

        s = s.Replace("\""", """")
        '再处理"\\"用原字符替换
        s = s.Replace(sp, "\")
        Return s
    End Function

    ''' <summary>
    ''' Returns the text before the first comma that lies outside quotes and brackets, and leaves in
    ''' s whatever follows that comma. For s = "a",[1,2],3 it returns "a" and leaves [1,2],3 in s. s
    ''' becomes "" when that comma is the last character and Nothing when no such comma exists; an
    ''' empty s returns "" and becomes Nothing.
    ''' </summary>
    Private Shared Function getArgToken(ByRef s As String) As String
        If s.Length = 0 Then s = Nothing : Return ""
        Dim ts As String
        Dim x As String

        Dim si As Integer = 0, ss As Integer
        '是否当前处于左右有"号的括起来的情况 0:正常 1:处于左有"
        Dim isInSps As Integer = 0, scope As Integer, isArr As Boolean
        Dim tpStr As String

        ss = s.Length '最大位数
        isArr = False
        scope = 0
        tpStr = ""


        Do While isArr = False And si < ss
            ts = s.Substring(si, 1)
            si = si + 1
            '遇到\的情况 连同\一起过滤 不管\后是什么字实际只能进行如下的过滤：
            'n换行
            'r行首
            'b退格
            't横向跳格
            '"转义字符
            '\\转为\
            If ts = "\" Then
                ' A backslash skips the next character, so an escaped quote never toggles the
                ' in-quote state.
                si = si + 1
            Else
                ' Outside quotes, brackets change the nesting depth; inside quotes, only a closing
                ' quote matters.
                If isInSps = 0 Then  '正常状态
                    Select Case ts
                        Case """"
                            isInSps = 1
                        Case "{", "["
                            scope = scope + 1
                        Case "]", "}"
                            scope = scope - 1
                        Case ","
                            If scope = 0 Then
                                isArr = True
                                ' si steps back onto the comma, so the comma is left out of the
                                ' token and skipped when the rest of s is taken.
                                si = si - 1
                            End If
                    End Select
                ElseIf isInSps = 1 Then  '处于左有"的状态
                    If ts = """" Then isInSps = 0
                End If
            End If

        Loop

        x = s.Substring(0, si)
        If si = ss Then
            s = Nothing
        Else
            If si + 1 = ss Then
                s = ""
            Else
                s = s.Substring(si + 1)
            End If
        End If

        Return x
    End Function

End Class
