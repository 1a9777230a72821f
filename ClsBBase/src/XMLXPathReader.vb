' Reads rows from an XML file through an XPath query, behind the iBF_DataReader contract. Call
' AddNamespace and SortExpression before Open, because Open builds the query from the sort and
' namespace settings current at that moment. After that, loop on Read and call FieldValue for each
' row. Each row is the node the iterator stands on, and a field is either that node's own text or
' the text of its first child whose name matches without regard to case. Failures go to Errore;
' when control comes back, GetFieldValue yields an empty string and Read yields False.
Imports System
Imports System.Data
Imports System.Xml
Imports System.Xml.XPath

Public Class XMLXPathReader
    Implements iBF_DataReader

    Private _FileName As String = ""
    Private _QueryString As String = ""
    Private _SortString As String = ""
    ''' <summary>
    ''' The Descending default never takes effect, because sorting happens only after
    ''' SortExpression, and that method always sets this field.
    ''' </summary>
    Private _SortOrder As XPath.XmlSortOrder = XPath.XmlSortOrder.Descending
    ''' <summary>
    ''' Stays Nothing until AddNamespace is called; once it is set, Open must compile the query.
    ''' </summary>
    Private _NamespaceManager As XmlNamespaceManager = Nothing

    Private objXPathDoc As XPathDocument
    Private objXPathNav As XPathNavigator
    Private objXPathIter As XPathNodeIterator

    ''' <summary>
    ''' Copied from Open's QueryString_Contain_Child; when True, a row's value is the current node's
    ''' own text and FieldName is ignored.
    ''' </summary>
    Private QueryStringContainChild As Boolean

    ''' <summary>
    ''' Has nothing to release, since XPathDocument keeps the whole document in memory.
    ''' </summary>
    Public Sub Close() Implements iBF_DataReader.Close
    End Sub

    ''' <summary>
    ''' The sort key is applied only on the next call to Open.
    ''' </summary>
    Public Sub SortExpression(ByVal SortString As String, Optional ByVal SortOrder As XPath.XmlSortOrder = XPath.XmlSortOrder.Ascending)
        _SortString = SortString
        _SortOrder = SortOrder
    End Sub

    Public Sub AddNamespace(ByVal Prefix As String, ByVal Url As String)
        ' The namespace manager is created with its own name table when the first prefix is added.
        If IsNothing(_NamespaceManager) Then _NamespaceManager = New XmlNamespaceManager(New NameTable())
        _NamespaceManager.AddNamespace(Prefix, Url)
    End Sub

    ''' <summary>
    ''' The two NOT_USED parameters are ignored.
    ''' </summary>
    Public Sub Open(Optional ByVal FileName As String = "", Optional ByVal NOT_USED As Object = Nothing, Optional ByVal QueryString As String = "", Optional ByVal QueryString_Contain_Child As Boolean = False, Optional ByVal NOT_USED2 As StoredProcedureParameters() = Nothing) Implements iBF_DataReader.Open
        _FileName = FileName
        _QueryString = QueryString
        Try
            ' If loading fails and Errore returns, objXPathDoc keeps its old value (Nothing on the
            ' first call), so CreateNavigator below also fails and Stream_NoRead is reported.
            objXPathDoc = New XPathDocument(_FileName)
        Catch ex As Exception
            Dim objErr As New Errore
            objErr.UnExpectedError(ErrInt.IO_InputNotFound, "", Nothing, True, False)
            objErr.ManagedInternalError("", Me.[GetType]().ToString() & ".Open", ErrInt.IO_InputNotFound, FileName & " not found or not valid format", Nothing, False)
        End Try

        Try
            objXPathNav = objXPathDoc.CreateNavigator()
            ' Plain Select is used only with no sort and no namespaces; otherwise the query is
            ' compiled so that AddSort and SetContext can act on it.
            If _SortString = "" And IsNothing(_NamespaceManager) Then
                objXPathIter = objXPathNav.Select(_QueryString)
            Else
                Dim XpathExpr As XPathExpression = objXPathNav.Compile(_QueryString)
                ' Sorts as text, so with a sort key of "@n" the values "10" and "9" are ordered as
                ' strings, not as numbers.
                If _SortString <> "" Then XpathExpr.AddSort(_SortString, _SortOrder, XmlCaseOrder.None, "", XmlDataType.Text)
                ' Lets prefixed names in the query resolve against the registered namespaces.
                If Not IsNothing(_NamespaceManager) Then XpathExpr.SetContext(_NamespaceManager)
                objXPathIter = objXPathNav.Select(XpathExpr)
            End If

        Catch ex As Exception
            Dim objErr As New Errore
            objErr.UnExpectedError(ErrInt.Stream_NoRead, "", Nothing, True, False)
            objErr.ManagedInternalError("", Me.[GetType]().ToString() & ".Open", ErrInt.Stream_NoRead, _QueryString & " QueryString Not Valid for " & _FileName, Nothing, False)
        End Try

        ' Set last, so it changes even when loading or selecting failed.
        QueryStringContainChild = QueryString_Contain_Child
    End Sub

    Public Overridable Function FieldValue(ByVal FieldName As Object) As Object Implements iBF_DataReader.FieldValue
        Return GetFieldValue(FieldName)
    End Function

    Public Function GetFieldValue(ByVal FieldName As Object) As Object Implements iBF_DataReader.GetFieldValue
        Dim RowIterator As XPathNodeIterator
        Try
            If QueryStringContainChild = True Then
                ' Returns the node's text, joined from all of its descendants.
                Return objXPathIter.Current.Value
            Else
                ' Scans the current node's children of every node type in document order, working
                ' on a copy so the main iterator does not move.
                RowIterator = objXPathIter.Current.Clone.SelectChildren(XPathNodeType.All)
                Do While (RowIterator.MoveNext)
                    ' The first match without regard to case wins: with FieldName "code", the
                    ' child <CODE>12</CODE> gives "12". When nothing matches, the result is "".
                    If UCase(RowIterator.Current.Name) = UCase(FieldName) Then
                        Return (RowIterator.Current.Value)
                    End If
                Loop
                Return ("")
            End If
        Catch ex As Exception
            Dim objErr As New Errore
            objErr.UnExpectedError(ErrInt.Stream_NoRead, "", Nothing, True, False)
            objErr.ManagedInternalError("", Me.[GetType]().ToString() & ".FieldValue", ErrInt.Stream_NoRead, "Element " + Conv(FieldName, VariantType.String, "") + " not found on " + _FileName + " filtered by " + _QueryString, Nothing, False)
        End Try

        Return ("")
    End Function

    Public Function Read() As Boolean Implements iBF_DataReader.Read
        Try
            ' The iterator starts before the first node, so Read must be called before the first
            ' field is read; it returns False once the rows are used up.
            Return objXPathIter.MoveNext()
        Catch ex As Exception
            Dim objErr As New Errore
            objErr.UnExpectedError(ErrInt.Stream_NoRead, "", Nothing, True, False)
            objErr.ManagedInternalError("", Me.[GetType]().ToString() & ".Read", ErrInt.Stream_NoRead, "Read failed or EOF on " & _FileName & " filtered by " & _QueryString, Nothing, False)
        End Try
    End Function
End Class
