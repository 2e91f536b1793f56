' A small working stand-in for the maker's library: DataClass, an in-memory tree of named values, references and threads.
Namespace Global.TechnoStyle
    ''' <summary>
    ''' Named entries in the order they were added: values (text), object references and child
    ''' threads (DataClass). A value added with no key takes the next free number as its key.
    ''' </summary>
    Public Class DataClass
        Private mKeys As New List(Of String)
        Private mItems As New Dictionary(Of String, Object)

        Private Sub Put(ByVal vKey As String, ByVal vItem As Object)
            If Not mItems.ContainsKey(vKey) Then mKeys.Add(vKey)
            mItems(vKey) = vItem
        End Sub
        Public Function Exists(ByVal vKey As String) As Boolean
            Return mItems.ContainsKey(vKey)
        End Function
        ''' <summary>The child thread; throws when there is none.</summary>
        Public Function Thread(ByVal vKey As String) As DataClass
            Dim lItem As Object = Nothing
            If Not mItems.TryGetValue(vKey, lItem) OrElse Not TypeOf lItem Is DataClass Then
                Throw New KeyNotFoundException("スレッド「" & vKey & "」がありません。")
            End If
            Return CType(lItem, DataClass)
        End Function
        ''' <summary>The child thread, appended when missing.</summary>
        Public Function CreateThread(ByVal vKey As String) As DataClass
            If Not (Exists(vKey) AndAlso TypeOf mItems(vKey) Is DataClass) Then Put(vKey, New DataClass)
            Return CType(mItems(vKey), DataClass)
        End Function
        ''' <summary>Adds or replaces a value; with no key (or "") the next free number is the key.</summary>
        Public Sub AddData(ByVal vValue As Object, Optional ByVal vKey As String = "")
            If String.IsNullOrEmpty(vKey) Then
                Dim lNo As Integer = mKeys.Count + 1
                Do While mItems.ContainsKey(CStr(lNo))
                    lNo += 1
                Loop
                vKey = CStr(lNo)
            End If
            Put(vKey, Convert.ToString(vValue))
        End Sub
        Public Sub AddReference(ByVal vObject As Object, ByVal vKey As String)
            Put(vKey, vObject)
        End Sub
        ''' <summary>The object kept under the key, Nothing when missing.</summary>
        Public Function DataReference(ByVal vKey As String) As Object
            Dim lItem As Object = Nothing
            mItems.TryGetValue(vKey, lItem)
            Return lItem
        End Function
        ''' <summary>The value of the key as text, "" when missing or a thread.</summary>
        Public Function DataValue(ByVal vKey As String) As String
            Dim lItem As Object = DataReference(vKey)
            If TypeOf lItem Is DataClass Then Return ""
            Return Convert.ToString(lItem)
        End Function
        ''' <summary>The value of the 1-based entry, "" past the end.</summary>
        Public Function DataValueOfNumber(ByVal vNumber As Integer) As String
            If vNumber < 1 OrElse vNumber > mKeys.Count Then Return ""
            Return DataValue(mKeys(vNumber - 1))
        End Function
        Public Sub RemoveData(ByVal vKey As String)
            If mItems.Remove(vKey) Then mKeys.Remove(vKey)
        End Sub
        Public Sub Clear()
            mKeys.Clear()
            mItems.Clear()
        End Sub
        Public ReadOnly Property DataCount As Integer
            Get
                Return mKeys.Count
            End Get
        End Property
        ''' <summary>The keys in order (a copy, so entries may be removed while it is read).</summary>
        Public ReadOnly Property Key As List(Of String)
            Get
                Return New List(Of String)(mKeys)
            End Get
        End Property
        ''' <summary>All values joined by the separator.</summary>
        Public Function GetAllDataValue(ByVal vSeparator As String) As String
            Return String.Join(vSeparator, mKeys.Select(Function(k) DataValue(k)))
        End Function
    End Class
End Namespace
