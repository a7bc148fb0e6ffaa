Public Class cConfiguredLists
    ''' <summary>
    ''' Entries keyed by RegisteryKey; FromString keeps the first entry for a key and skips later
    ''' duplicates.
    ''' </summary>
    Public DicList As New Dictionary(Of String, cConfiguredList)
    ''' <summary>
    ''' Set by FromString to the key of the last added entry whose DefaultList is nonzero; it is
    ''' left unchanged when no entry is marked.
    ''' </summary>
    Public DefaultRegistryKey As String
    Public Sub ToListView(ByRef lv As ListView)
        On Error GoTo subError
        Dim l As cConfiguredList
        Dim Item As ListViewItem

        'Clear previous items
2:
        ' Clearing comes before the empty check, so an empty dictionary still leaves the view
        ' empty.
        lv.Items.Clear()

1:
        If DicList.Count = 0 Then
            Exit Sub
        End If

3:
        For Each l In DicList.Values
4:
            ' Each row shows List, with Site as a subitem and the key kept in Tag.
            Item = lv.Items.Add(l.List)
5:
            Item.SubItems.Add(l.Site)
6:
            Item.Tag = l.RegisteryKey
7:
        Next

190:
        Exit Sub

subError:
200:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ConfiguredLists.ToListView")
    End Sub

    Public Sub FromString(ByVal StringToParse As String)
10:
        On Error GoTo subError
        Dim l As cConfiguredList
        Dim aryEntries As Object
        Dim aryEntry As Object
20:
        ' Entries are split on "|" and fields on ";" in the order key;site;list;default, e.g.
        ' "k1;s1;L1;1|k2;s2;L2".
        aryEntries = Split(StringToParse, "|")
30:
        For Each aryEntry In aryEntries
40:
            aryEntry = Split(aryEntry, ";")
            'Get values from string
50:
            l = New cConfiguredList
60:
            With l
70:
                .RegisteryKey = aryEntry(0)
90:
                .Site = aryEntry(1)
100:
                .List = aryEntry(2)

                On Error Resume Next
                ' If there is no fourth field, the index error is skipped and DefaultList stays 0.
                ' Resume Next then stays in effect for the rest of the method.
                .DefaultList = aryEntry(3)
                Err.Clear()
130:
            End With
            'Avoid duplicate keys
140:
            If DicList.ContainsKey(l.RegisteryKey) = False Then
150:
                DicList.Add(l.RegisteryKey, l)
                ' Any nonzero value counts as True here.
                If l.DefaultList Then
                    DefaultRegistryKey = l.RegisteryKey
                End If
160:
            End If
170:
        Next
180:
        l = Nothing
190:
        Exit Sub
subError:
200:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ConfiguredLists.SetString")
    End Sub
    Public Function ToStringValues() As String
        Dim l As cConfiguredList
        Dim s As String
        Dim ret As String = ""

10:
        On Error GoTo subError
20:
        ' An empty dictionary returns "".
        If DicList.Count > 0 Then
30:
            For Each l In DicList.Values
70:
                If Not l Is Nothing Then
80:
                    With l
90:
                        s = .RegisteryKey & ";"
100:
                        s &= .Site & ";"
110:
                        s &= .List & ";"
                        ' Writes the same format FromString reads, e.g. "k1;s1;L1;1".
                        s &= l.DefaultList
120:
                    End With
130:
                    ' "|" goes only between entries, never before the first one.
                    If ret <> "" Then
140:
                        ret &= "|" & s
150:
                    Else
160:
                        ret = s
170:
                    End If
180:
                End If
190:
            Next
200:
        End If
210:
        ToStringValues = ret
220:
        l = Nothing
230:
        Exit Function
subError:
240:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ConfiguredLists.ToString")
    End Function
End Class

Public Class cConfiguredList
    Public RegisteryKey As String
    Public Site As String
    Public List As String
    Public DefaultList As Integer
End Class
