#Region "Imports"

Imports System.Reflection
Imports System.IO
Imports System.Xml
#End Region

''' <summary>
''' This class is itself one of the describers found by the assembly scan. It returns "" for any
''' case it does not handle, so the search moves on to the next describer.
''' </summary>
Public NotInheritable Class ClsDescriptions
    Implements IException

#Region "Interface"

#Region "Méthodes"

#Region "IException"


    ''' <summary>
    ''' This shadows the Visual Basic vbCrLf constant inside this class, so line breaks follow
    ''' Environment.NewLine.
    ''' </summary>
    Private ReadOnly Property VbCrLf() As String
        Get
            Return Environment.NewLine
        End Get
    End Property

    Public Function GetDescription(ByVal pEx As System.Exception, ByVal pParams As ColParams) As String Implements IException.GetDescription
        Dim lParam As SParam
        Dim lsRet As String = ""

        If TypeOf pEx Is System.IO.IOException Then
            If pParams Is Nothing Then Return ""
            For Each lParam In pParams
                ' The match is a case-insensitive substring test, and the loop never exits
                ' early, so the last matching parameter wins. The broader "file" pass runs
                ' only when no name contains "filename".
                If lParam.Name.ToLower.IndexOf("filename") <> -1 Then
                    lsRet = "Erreur d'accès au fichier : """ + lParam.Objet.ToString + """"
                End If
            Next
            If lsRet = "" Then
                For Each lParam In pParams
                    If lParam.Name.ToLower.IndexOf("file") <> -1 Then
                        lsRet = "Erreur d'accès au fichier : """ + lParam.Objet.ToString + """"
                    End If
                Next
            End If
        ElseIf TypeOf pEx Is System.IndexOutOfRangeException Then
            If pParams Is Nothing Then Return ""
            For Each lParam In pParams
                ' Only a parameter whose name contains "col" and that holds a collection is
                ' reported. The message gives the parameter name, not the index.
                If lParam.Name.ToLower.IndexOf("col") <> -1 And (TypeOf lParam.Objet Is ICollection Or TypeOf lParam.Objet Is IList) Then
                    lsRet = "Tentative d'accès à un élément hors du tableau : " + lParam.Name
                End If
            Next
        ElseIf TypeOf pEx Is System.Xml.XmlException Then
            ' Item(String) returns the first parameter whose name contains the text. This
            ' means "file" would also match a parameter named "filename". Without parameters
            ' there is no file name, and the line and position are still given.
            If pParams Is Nothing Then pParams = New ColParams
            lParam = pParams.Item("filename")
            If lParam.Objet Is Nothing Then lParam = pParams.Item("file")
            If lParam.Objet Is Nothing Then
                lsRet = "Erreur dans le dowument XML"
            Else
                lsRet = "Erreur dans le fichier """ + lParam.Objet.ToString + """"
            End If
            ' XmlException reports 0 for the line and the position when it has no line
            ' information.
            lsRet += " a la ligne " + CType(pEx, System.Xml.XmlException).LineNumber.ToString + " et à la colonne " + CType(pEx, System.Xml.XmlException).LinePosition.ToString + VbCrLf
            lsRet += "  Message : " + CType(pEx, System.Xml.XmlException).Message
        End If

        Return lsRet
    End Function

    Public Function GetDescription(ByVal pObj As Object) As String Implements IException.GetDescription
        Dim ii As Integer
        Dim lItem As Object
        Dim lsRet As String = ""

        If TypeOf pObj Is String Then
            lsRet = pObj.ToString
        ElseIf TypeOf pObj Is Array Then
            ' The element type shown is that of the first element, not the array's declared
            ' type. For example, an Object() whose first item is "a" reports System.String.
            ' An empty array, or one whose first element is Nothing, reports its declared type.
            lItem = CType(pObj, Array).Cast(Of Object).FirstOrDefault()
            lsRet = "Array de " + If(lItem Is Nothing, pObj.GetType.GetElementType, lItem.GetType).FullName + VbCrLf
            lsRet += "    Length = " + CType(pObj, Array).Length.ToString + VbCrLf
            lsRet += "    Eléments :"
            ii = 0
            ' Enumerating also lists the elements of an array of several dimensions, row by row.
            For Each lItem In CType(pObj, Array)
                ' Each element goes back through the full describer search, so nested
                ' collections and exceptions are described recursively.
                lsRet += VbCrLf + "    " + ii.ToString + ":" + Description(lItem)
                ii += 1
            Next
        ElseIf TypeOf pObj Is ArrayList Then
            lsRet = "ArrayList" + VbCrLf
            lsRet += "    Count = " + CType(pObj, ArrayList).Count.ToString + VbCrLf
            lsRet += "    Eléments :"
            For ii = 0 To CType(pObj, ArrayList).Count - 1
                lsRet += VbCrLf + "    " + ii.ToString + ":" + Description(CType(pObj, ArrayList).Item(ii))
            Next
        ElseIf TypeOf pObj Is IEnumerable Then
            lsRet = "IEnumerable"
            ii = 0
            For Each lItem In CType(pObj, IEnumerable)
                lsRet += VbCrLf + "    " + ii.ToString + " : " + Description(lItem)
                ii += 1
            Next
        ElseIf TypeOf pObj Is IEnumerator Then
            lsRet = "IEnumerator"
            ii = 0
            ' Reset rewinds to the first element, and the loop leaves the enumerator past its
            ' end. If Reset throws, the caller's Try catches it and this describer counts as
            ' giving no answer.
            CType(pObj, IEnumerator).Reset()
            While CType(pObj, IEnumerator).MoveNext
                lsRet += VbCrLf + "    " + ii.ToString + " : " + Description(CType(pObj, IEnumerator).Current)
                ii += 1
            End While
        ElseIf TypeOf pObj Is System.Exception Then
            ' No parameters are passed, so the branches that need context have none.
            lsRet = Description(CType(pObj, System.Exception), CType(Nothing, ColParams))
        End If
        Return lsRet
    End Function

    Public Function GetDetail(ByVal pEx As System.Exception, ByVal pParams As ColParams) As String Implements IException.GetDetail
        ' An empty detail makes Detail try other describers, then fall back to pEx.ToString.
        Return ""
    End Function
#End Region

#End Region


    ''' <summary>
    ''' Returns description of an exception
    ''' </summary>
    ''' <param name="pEx">Exception</param>
    ''' <param name="pParams">Parameters of the exception</param>
    ''' <returns>Description of the exception</returns>
    ''' <remarks>Calls all Exception writer implemented in exceptions assemblies
    ''' and returns the first not empty description.
    ''' If no assembly is able to return the description of the exception, then pEx.ToString is returned.</remarks>
    Friend Overloads Shared Function Description(ByVal pEx As System.Exception, ByVal pParams As ColParams) As String

        ' Assemblies are asked in the order the AppDomain reports them. Inside each assembly,
        ' types are asked in GetTypes order, and the first non-empty text is returned.
        Dim lAss As [Assembly]
        Dim lAssAll As [Assembly]() = Threading.Thread.GetDomain.GetAssemblies()
        Dim lsRet As String = ""

        If pEx Is Nothing Then Return "<nothing>"
        For Each lAss In lAssAll

            lsRet = Description(pEx, pParams, lAss)

            If lsRet <> "" Then
                GC.Collect()
                Return lsRet
            End If
        Next

        ' This is reached only when every describer returned "" or threw.
        If lsRet = "" Then lsRet = pEx.ToString
        GC.Collect()
        Return lsRet

    End Function

    ''' <summary>
    ''' Returns description of an object
    ''' </summary>
    ''' <param name="pObj">Object</param>
    ''' <returns>Description of the object</returns>
    ''' <remarks>Calls all Exception writer implemented in exceptions assemblies
    ''' and returns the first not empty description.
    ''' If no assembly is able to return the description of the object, then pObj.ToString is returned.</remarks>
    Friend Overloads Shared Function Description(ByVal pObj As Object) As String

        Dim lAss As [Assembly]
        Dim lAssAll As [Assembly]() = Threading.Thread.GetDomain.GetAssemblies()
        Dim lsRet As String = ""

        If pObj Is Nothing Then Return "<nothing>"
        For Each lAss In lAssAll

            lsRet = Description(pObj, lAss)

            If lsRet <> "" Then
                GC.Collect()
                Return lsRet
            End If
        Next

        If lsRet = "" Then lsRet = pObj.ToString
        GC.Collect()
        Return lsRet

    End Function

    ''' <summary>
    ''' Returns details of an exception
    ''' </summary>
    ''' <param name="pEx">Exception</param>
    ''' <param name="pParams">Exception parameters</param>
    ''' <remarks>Calls all Exception writer implemented in exceptions assemblies
    ''' and returns the first not empty detail.
    ''' If no assembly is able to return the detail of the exception, then pEx.ToString is returned.</remarks>
    Friend Overloads Shared Function Detail(ByVal pEx As System.Exception, ByVal pParams As ColParams) As String


        Dim lAss As [Assembly]
        Dim lAssAll As [Assembly]() = Threading.Thread.GetDomain.GetAssemblies()
        Dim lsRet As String = ""

        If pEx Is Nothing Then Return "<nothing>"
        For Each lAss In lAssAll

            lsRet = Detail(pEx, pParams, lAss)

            If lsRet <> "" Then
                GC.Collect()
                Return lsRet
            End If
        Next

        If lsRet = "" Then lsRet = pEx.ToString
        GC.Collect()
        Return lsRet

    End Function


    Private Overloads Shared Function Description(ByVal pEx As System.Exception, ByVal pParams As ColParams, ByVal pAssemb As [Assembly]) As String

        Dim lsRet As String = ""
        Dim lType As [System].Type
        Dim lIexc As IException = Nothing

        For Each lType In GetTypes(pAssemb)
            ' The interface is matched by name, ignoring case, so an IException from another
            ' namespace also matches. That case fails the cast below and is skipped.
            If lType.GetInterface("IException", True) IsNot Nothing And lType.IsClass Then
                Try
                    ' A new instance is created for each matching type on every call. A type
                    ' with no public parameterless constructor, or an abstract one, throws
                    ' here and is skipped.
                    lIexc = CType(pAssemb.CreateInstance(lType.ToString()), IException)
                    lsRet = lIexc.GetDescription(pEx, pParams)
                    lIexc = Nothing
                Catch ex As System.Exception
                    lsRet = ""
                End Try
                If lsRet <> "" Then
                    Return lsRet
                End If
            End If
        Next

        Return ""

    End Function

    Private Overloads Shared Function Description(ByVal pObj As Object, ByVal pAssemb As [Assembly]) As String

        Dim lsRet As String = ""
        Dim lType As [System].Type
        Dim lIexc As IException = Nothing

        For Each lType In GetTypes(pAssemb)
            If lType.GetInterface("IException", True) IsNot Nothing And lType.IsClass Then
                Try
                    lIexc = CType(pAssemb.CreateInstance(lType.ToString()), IException)
                    lsRet = lIexc.GetDescription(pObj)
                    lIexc = Nothing
                Catch ex As System.Exception
                    lsRet = ""
                End Try
                If lsRet <> "" Then
                    Return lsRet
                End If
            End If
        Next

        Return ""

    End Function

    Private Overloads Shared Function Detail(ByVal pEx As System.Exception, ByVal pParams As ColParams, ByVal pAssemb As [Assembly]) As String

        Dim lsRet As String = ""
        Dim lType As [System].Type
        Dim lIexc As IException = Nothing

        For Each lType In GetTypes(pAssemb)
            If lType.GetInterface("IException", True) IsNot Nothing And lType.IsClass Then
                Try
                    lIexc = CType(pAssemb.CreateInstance(lType.ToString()), IException)
                    lsRet = lIexc.GetDetail(pEx, pParams)
                    lIexc = Nothing
                Catch ex As System.Exception
                    lsRet = ""
                End Try
                If lsRet <> "" Then
                    Return lsRet
                End If
            End If
        Next

        Return ""

    End Function

    ''' <summary>
    ''' The types of an assembly. An assembly with a dependency that cannot be loaded gives none,
    ''' so the describer search skips it.
    ''' </summary>
    Private Shared Function GetTypes(ByVal pAssemb As [Assembly]) As [System].Type()
        Try
            Return pAssemb.GetTypes
        Catch ex As ReflectionTypeLoadException
            Return New [System].Type() {}
        End Try
    End Function

#End Region


End Class

''' <summary>
''' This is an ordered list of SParam that allows duplicate names. Lookup by name uses insertion
''' order.
''' </summary>
Public NotInheritable Class ColParams
    Inherits CollectionBase

#Region "Methods"
#Region "Method - Add"
    Public Overloads Function Add(ByVal pParam As SParam) As SParam
        Me.InnerList.Add(pParam)
        Return pParam
    End Function

    Public Overloads Function Add(ByVal pName As String, ByVal pObj As Object) As SParam
        Dim lpar As New SParam(pName, pObj)
        Return Me.Add(lpar)
    End Function
#End Region

#Region "Method - Remove"
    ''' <summary>
    ''' This removes only the first entry equal to pParam. Nothing happens if no entry matches.
    ''' </summary>
    Public Overloads Sub Remove(ByVal pParam As SParam)
        Me.InnerList.Remove(pParam)
    End Sub
#End Region
#End Region

#Region "Property"
#Region "Property - Item"
    ''' <summary>
    ''' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the inner list.
    ''' </summary>
    Default Public Property Item(ByVal pIndex As Integer) As SParam
        Get
            Return CType(Me.InnerList(pIndex), SParam)
        End Get
        Set(ByVal Value As SParam)
            Me.InnerList(pIndex) = Value
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal pStr As String) As SParam
        Get
            Dim lpar As SParam
            For Each lpar In Me.InnerList
                ' The lookup is a case-insensitive substring test, first match in insertion
                ' order. It returns Nothing when no name matches.
                If lpar.Name.ToLower.IndexOf(pStr.ToLower) <> -1 Then Return lpar
            Next
            Return Nothing
        End Get
    End Property
#End Region

#End Region

#Region "Interface"

#Region "Methods"

#Region "Object"

    Public Overrides Function ToString() As String
        ' Each parameter goes on its own indented line, and every line ends with a newline,
        ' including the last.
        Dim lsRet As String = "ColParams, Count=" + Count.ToString + ", Items :" + Environment.NewLine
        Dim larg As SParam

        For Each larg In Me
            lsRet += "  " + larg.ToString + Environment.NewLine
        Next

        Return lsRet
    End Function

#End Region

#End Region

#End Region

End Class
