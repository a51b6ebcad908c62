''' <summary>
''' Checks that a draft is linked to exactly one 3D model and reads two custom properties from that
''' model: the default-symbol text and one placeholder text. IsModelLinkOK validates the links first
''' and returns early on zero links, on more than one link, or on an assembly link. Only a single
''' part link goes on to the property read in getUngekennzeichneteOberflaechen. getPartInfos skips
''' these checks, takes the first link directly and hands the property values back through its ByRef
''' arguments, so it expects the draft to have at least one link. Every failure is reported through
''' ErrorMessage, built from NLS strings under "MessageText.*".
''' </summary>
Friend Module ModulePart

    ''' <summary>
    ''' IsAsmLink is True for any assembly link, even when the result is False because assembly
    ''' drawings are not allowed. An allowed assembly link returns True without reading any
    ''' properties. ErrorMessage is assigned only on the failure paths.
    ''' </summary>
    Friend Function IsModelLinkOK(objDraft As SolidEdgeDraft_VALRETIA.DraftDocument, _
                          ToolConfig As ToolGlobalPreferences, _
                          ToolNLS As VALRETIA.Framework.Text.NLS, _
                          ShowMessages As Boolean, _
                          ByRef IsAsmLink As Boolean, _
                          ByRef ErrorMessage As String) As Boolean

        Dim ErrorMnr As Integer

        Dim objModelLinks As SolidEdgeDraft_VALRETIA.ModelLinks = Nothing
        Dim objModelLink As SolidEdgeDraft_VALRETIA.ModelLink = Nothing

        ' Reset first so every return path leaves IsAsmLink defined.
        IsAsmLink = False ''-- default

        ' Get the model links collection.
        objModelLinks = objDraft.ModelLinks

        '' here we can attach an Part
        If objModelLinks.Count = 0 Then
            ' Example: a draft with no model links gets the No3DLink text, which is shown only if
            ' ShowMessages is set, and the function returns False.
            ErrorMessage = ToolNLS.GetNLString("MessageText.No3DLink", ErrorMnr)
            If ShowMessages Then
                MsgBox(ErrorMessage)
            End If
            Return False
        Else
            If objModelLinks.Count > 1 Then
                ErrorMessage = ToolNLS.GetNLString("MessageText.TooManyLinks", ErrorMnr)
                If ShowMessages Then
                    MsgBox(ErrorMessage)
                End If
                Return False
            End If

            ' ModelLinks is indexed from 1, and at this point Count is exactly 1.
            objModelLink = objModelLinks.Item(1)

            If objModelLink.ModelType = SolidEdgeDraft_VALRETIA.ModelLinkTypeConstants.igAssemblyModel Then
                IsAsmLink = True
                If ToolConfig.AllowAssemblyDrawings Then
                    Return True
                Else
                    ErrorMessage = ToolNLS.GetNLString("MessageText.NoAsmLink", ErrorMnr)
                    If ShowMessages Then
                        MsgBox(ErrorMessage)
                    End If
                    Return False
                End If
            End If
        End If

        Dim UngekennzeichneteOberflaechen As String = ""
        Dim PlaceholderSymbols As List(Of String) = Nothing

        ' Only a single non-assembly link reaches this call. The two property values land in
        ' locals and are dropped; only the success flag and ErrorMessage are used.
        Dim sResult As Boolean = getUngekennzeichneteOberflaechen(CType(objModelLink.ModelDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), _
                                                              ToolNLS, _
                                                              ToolConfig.PropertyNameForDefaultSymbol, _
                                                              ToolConfig.PropertyNameForPlaceholders, _
                                                              UngekennzeichneteOberflaechen, _
                                                             PlaceholderSymbols, _
                                                             ErrorMessage)
        ' The message box appears only when the read failed and ShowMessages is set.
        If Not sResult And ShowMessages Then MsgBox(ErrorMessage)
        Return sResult

    End Function

    ''' <summary>
    ''' Unlike IsModelLinkOK, this does not check the link count or the model type before returning
    ''' the properties of the first linked model.
    ''' </summary>
    Friend Function getPartInfos(objDraft As SolidEdgeDraft_VALRETIA.DraftDocument, _
                                    ToolConfig As ToolGlobalPreferences, _
                                    ToolNLS As VALRETIA.Framework.Text.NLS, _
                                    ByRef UngekennzOberflaechen As String, _
                                    ByRef PlaceholderSymbols As List(Of String), _
                                    ByRef ErrorMessage As String) As Boolean

        Dim objModelLinks As SolidEdgeDraft_VALRETIA.ModelLinks = Nothing
        Dim objModelLink As SolidEdgeDraft_VALRETIA.ModelLink = Nothing

        ' Get the model links collection.
        objModelLinks = objDraft.ModelLinks

        '' here we can attach an Part
        objModelLink = objModelLinks.Item(1)

        Return getUngekennzeichneteOberflaechen(CType(objModelLink.ModelDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), _
                                                ToolNLS, _
                                                ToolConfig.PropertyNameForDefaultSymbol, _
                                                ToolConfig.PropertyNameForPlaceholders, _
                                                UngekennzOberflaechen, _
                                                PlaceholderSymbols, _
                                                ErrorMessage)
    End Function

    ''' <summary>
    ''' Reads the two custom properties named by the arguments. After trimming, whitespace-only
    ''' values count as empty.
    ''' </summary>
    Private Function getUngekennzeichneteOberflaechen(objPart As SolidEdgeFramework_VALRETIA.SolidEdgeDocument, _
                                                      MyLang As VALRETIA.Framework.Text.NLS, _
                                                      NameUngekennzOberflaechen As String, _
                                                      NamePlaceholderSymbol As String, _
                                                      ByRef UngekennzOberflaechen As String, _
                                                      ByRef PlaceholderSymbols As List(Of String), _
                                                      ByRef ErrorMessage As String) As Boolean
        Dim ErrorMnr As Integer
        UngekennzOberflaechen = VALRETIA.SolidEdge.Basic.SEProperties.GetDocCustomProperty(objPart, NameUngekennzOberflaechen).Trim

        ' The list is always replaced by a new one holding at most one entry, the trimmed
        ' placeholder property.
        PlaceholderSymbols = New List(Of String)
        Dim PlaceholderText As String = VALRETIA.SolidEdge.Basic.SEProperties.GetDocCustomProperty(objPart, NamePlaceholderSymbol).Trim
        If Not String.IsNullOrEmpty(PlaceholderText) Then PlaceholderSymbols.Add(PlaceholderText)

        ' Success needs at least one of the two values. Example: an empty default and a
        ' placeholder of "Ra" gives True with the list ["Ra"]. Two empty values give False.
        If UngekennzOberflaechen <> "" Or PlaceholderSymbols.Count > 0 Then
            Return True
        Else
            ' The two property names are passed as arguments for the NoValuesInModel message text.
            ErrorMessage = MyLang.GetNLString("MessageText.NoValuesInModel", ErrorMnr, NameUngekennzOberflaechen, NamePlaceholderSymbol)
            Return False
        End If
    End Function

End Module
