' Builds the text of an error dialog from an exception, caller-supplied text and a parameter
' collection, then passes it to FrmShowError.InitDialog and returns that dialog's result. SParam
' pairs a name with any value and renders both on one line. IException declares the description
' and detail hooks, and Main exposes only the shared Show method.
Imports System.Exception

Public Structure SParam
    Dim Name As String
    Dim Objet As Object

    Sub New(ByVal pName As String, ByVal pObj As Object)
        Name = pName
        Objet = pObj
    End Sub

    Public Overrides Function ToString() As String
        ' VB string comparison treats Nothing as "", so a default SParam with no Name also takes
        ' the unnamed branch.
        If Name <> "" Then
            If Objet Is Nothing Then
                Return "Objet " & Name & ", Valeur : nothing"
            Else
                Return "Objet " & Name & ", Type (" & Objet.GetType().FullName & ") : " & ClsDescriptions.Description(Objet)
            End If
        Else
            If Objet Is Nothing Then
                Return "Objet <sans nom>, Valeur : nothing"
            Else
                Return "Objet <sans nom>, Type (" & Objet.GetType().FullName & ") : " & ClsDescriptions.Description(Objet)
            End If
        End If
    End Function
End Structure

Public Interface IException
    Function GetDetail( _
        ByVal pEx As System.Exception, _
        ByVal pParams As ColParams) As String

    Function GetDescription( _
        ByVal pEx As System.Exception, _
        ByVal pParams As ColParams _
        ) As String

    Function GetDescription( _
        ByVal pObj As Object _
        ) As String
End Interface

Public NotInheritable Class Main
    Private Sub New()
        'Impossible d'instancier cette classe
    End Sub

    Public Shared Function Show(ByVal pEx As System.Exception, _
        Optional ByVal pTitle As String = "Erreur", _
        Optional ByVal pDescription As String = "", _
        Optional ByVal pParams As ColParams = Nothing, _
        Optional ByVal pAddDetail As String = "", _
        Optional ByVal pIcones As MessageBoxIcon = MessageBoxIcon.None, _
        Optional ByVal pButtons As MessageBoxButtons = MessageBoxButtons.OK, _
        Optional ByVal pDefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1 _
        ) As DialogResult
        Dim Desc As String = ""
        Dim Detail As String = ""

        ' A caller description wins; otherwise it comes from the exception, and only with neither
        ' is the fixed text used, so Show(Nothing) yields "Pas de description" with an empty
        ' detail.
        If pDescription <> "" Then
            Desc = pDescription
        Else
            If Not (pEx Is Nothing) Then
                Desc = ClsDescriptions.Description(pEx, pParams)
            Else
                Desc = "Pas de description"
            End If
        End If

        ' Detail sections are appended in a fixed order: extra information, exception, then
        ' parameters. Each of the first two ends with a blank line, and a section is skipped when
        ' its input is empty or Nothing.
        If pAddDetail <> "" Then
            Detail = "Informations : " & pAddDetail & Environment.NewLine & Environment.NewLine
        End If

        If Not (pEx Is Nothing) Then
            Detail = Detail & "Exception : " & ClsDescriptions.Detail(pEx, pParams) & Environment.NewLine & Environment.NewLine
        End If

        If Not (pParams Is Nothing) Then
            Detail = Detail & "Paramètres de l'exception : " & pParams.ToString()
        End If

        Return FrmShowError.InitDialog(Desc, Detail, pTitle, pIcones, pButtons, pDefaultButton)
    End Function
End Class
