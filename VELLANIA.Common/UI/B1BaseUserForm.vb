' Base class for add-on forms built with the SAP Business One UI API. A derived class calls
' CreateForm to build the form from XML; this stores the form, its type and its unique ID, then
' registers an event filter for the type and attaches handlers. The application's item, menu,
' right-click and form-data callbacks are narrowed to this form and raised again as protected
' Before/After events. An optional owner UID makes the form act as a child that takes focus
' whenever its owner is touched. On unload the filters and handlers are removed.
Imports VELLANIA.Common.UI

Namespace UI

#Region " B1USERFORM.VB "

    Partial Public MustInherit Class B1BaseUserForm

#Region " CLASS MEMBERS "
        ''' <summary>
        ''' An empty string means the form has no owner, and the owner check in the item handler is
        ''' skipped.
        ''' </summary>
        Private _OwnerUID As String = ""
		Private _Form As SAPbouiCOM.Form
		Private _FormUniqueID As String
		Private _FormType As String

#End Region

#Region " CLASS EVENTS "

		''' <summary>
		''' Only the Before events carry BubbleEvent ByRef, so a subscriber can set it to False to
		''' stop the application from completing the action. The After events are informational
		''' only.
		''' </summary>
		Protected Event BeforeItemAction(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        Protected Event AfterItemAction(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent)
        Protected Event BeforeMenuClick(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Protected Event AfterMenuClick(ByRef pVal As SAPbouiCOM.MenuEvent)
        Protected Event BeforeRightClick(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        Protected Event AfterRightClick(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo)
        Protected Event BeforeFormDataEvent(ByRef businessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        Protected Event AfterFormDataEvent(ByRef businessObjectInfo As SAPbouiCOM.BusinessObjectInfo)

#End Region

#Region " PROPERTIES "

        Protected ReadOnly Property Form() As SAPbouiCOM.Form
            Get
                Return (Me._Form)
            End Get
        End Property


        Protected ReadOnly Property FormUniqueID() As String
            Get
                Return (Me._FormUniqueID)
            End Get
        End Property

        Protected ReadOnly Property FormType() As String
            Get
                Return (Me._FormType)
            End Get
        End Property

#End Region

#Region " FORM CREATION "

        ''' <summary>
        ''' Every field must be set before the filters and handlers are attached, because the
        ''' handlers compare incoming UIDs with _FormUniqueID.
        ''' </summary>
        Protected Sub CreateForm(ByVal formType As String, ByVal xmlData As String, ByVal modality As SAPbouiCOM.BoFormModality, Optional ByVal objectType As String = "")
            Try
                Dim creationParams As SAPbouiCOM.FormCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)


                creationParams.FormType = formType
                ' The XML passes through UiUtils.EnableAdaptFontSizeInFormXmlData before the form
                ' is built, so the form is created from the adjusted XML and not from the raw
                ' input.
                creationParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(xmlData)
                creationParams.UniqueID = AddOn.GenerateFormUID()
                creationParams.Modality = modality
                creationParams.ObjectType = objectType

                Me._Form = AddOn.sboApp.Forms.AddEx(creationParams)
                Me._FormType = formType
                ' The UID is read back from the created form rather than taken from
                ' creationParams.
                Me._FormUniqueID = Me.Form.UniqueID

                Me.SetEventFilters()
                Me.AddHandlers()

            Catch ex As Exception

                Servizi.ServiziLog.LogException(ex)

                ' A COMException with ErrorCode -10 is logged and swallowed. Every other exception
                ' is logged and rethrown. When it is swallowed, _Form can stay Nothing, which Show
                ' guards against.
                If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse CType(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                    Throw
                End If

            End Try
        End Sub

        Public Overridable Sub Show()
            ' This does nothing if CreateForm failed silently, so the caller gets no error.
            If Not Me._Form Is Nothing Then
                UiUtils.CentraForm(Me.Form)
                Me.Form.Visible = True

            End If
        End Sub

        Public Sub SetOwner(ownerUID As String)
            Me._OwnerUID = ownerUID
        End Sub


#End Region

#Region " INIT FORM "

        Private Sub SetEventFilters()
            ' The filter is by form type, not UID, so events from other forms of the same type can
            ' still arrive; the handlers below filter by UID.
            AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, Me._FormType)
        End Sub

        Private Sub RemoveFilters()
            AddOn.RemoveEventFilters(Me._FormType)
        End Sub

#End Region

#Region " EVENTS "

        Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

            ' This check runs before the own-form check. Any item event on the owner, whether
            ' before or after the action, re-selects this form and cancels the event.
            If Not Me._OwnerUID = "" AndAlso pVal.FormUID = Me._OwnerUID Then
                Me.Form.Select()
                BubbleEvent = False
                Exit Sub
            End If

            If pVal.FormUID = Me._FormUniqueID Then
                If pVal.BeforeAction Then
                    RaiseEvent BeforeItemAction(FormUID, pVal, BubbleEvent)

                Else
                    RaiseEvent AfterItemAction(FormUID, pVal)

                    ' BubbleEvent is the value passed in, because AfterItemAction cannot change
                    ' it. Cleanup happens only on an after-action unload that arrives with
                    ' BubbleEvent True.
                    If BubbleEvent Then
                        Select Case pVal.EventType

                            Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                                Me.RemoveFilters()
                                Me.RemoveHandlers()
                        End Select
                    End If
                End If
            End If
        End Sub

        Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
            ' Menu events carry no form UID, so they are routed by whether this form is currently
            ' selected.
            If Me.Form.Selected Then
                If pVal.BeforeAction Then
                    RaiseEvent BeforeMenuClick(pVal, BubbleEvent)

                Else
                    RaiseEvent AfterMenuClick(pVal)

                End If
            End If
        End Sub

        Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
            If eventInfo.FormUID = Me._FormUniqueID Then
                If eventInfo.BeforeAction Then
                    RaiseEvent BeforeRightClick(eventInfo, BubbleEvent)

                Else
                    RaiseEvent AfterRightClick(eventInfo)

                End If
            End If
        End Sub

        Private Sub SBO_Application_FormDataEvent(ByRef businessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
            If businessObjectInfo.FormUID = Me._FormUniqueID Then
                If businessObjectInfo.BeforeAction Then
                    RaiseEvent BeforeFormDataEvent(businessObjectInfo, BubbleEvent)
                Else
                    RaiseEvent AfterFormDataEvent(businessObjectInfo)
                End If
            End If
        End Sub

#End Region

#Region " METHODS "

		''' <summary>
		''' Delegates to AddOn, passing this form instance so the value is read from this form and
		''' not another.
		''' </summary>
		Protected Function GetUdsValue(ByVal itemUID As String) As String
            Return (AddOn.GetUdsValue(Me._Form, itemUID))
		End Function

		Protected Sub SetUdsValue(ByVal itemUID As String, ByVal value As String)
            AddOn.SetUdsValue(Me._Form, itemUID, value)
		End Sub

        Protected Sub Close()
            Me.Form.Close()
        End Sub

#End Region

	End Class

#End Region

End Namespace
