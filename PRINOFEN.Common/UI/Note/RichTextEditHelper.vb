' Sets up a DevExpress RichEditControl for restricted note editing through one shared method that
' callers apply to each control. It switches to the simple view, keeps character formatting and
' floating objects at their default capability, disables styles, hyperlinks, pictures, bookmarks,
' paragraph features, tables, sections and numbering, and then drops the Ctrl+5 shortcut bindings.
Imports System.Windows.Forms
Imports DevExpress.XtraRichEdit

Namespace UI.Note
    Public Class RichTextEditHelper

        Public Shared Sub ImpostaRichTextEdit(control As RichEditControl)
            ' The simple view shows the text without the page layout of the print view.
            control.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.Simple

            ' Every cast here expects control.Options to derive from RichEditControlOptionsBase
            ' and throws InvalidCastException otherwise; Default leaves each capability as the
            ' control enables it by default.
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.CharacterFormatting = DevExpress.XtraRichEdit.DocumentCapability.Default
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.CharacterStyle = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.Hyperlinks = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.InlinePictures = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.ParagraphStyle = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.Bookmarks = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            ' Unlike the lines around it, floating objects stay at Default rather than Disabled.
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.FloatingObjects = DevExpress.XtraRichEdit.DocumentCapability.Default
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.ParagraphFormatting = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.ParagraphTabs = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.Tables = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.TableStyle = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.Sections = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            ' Bulleted, simple and multilevel numbering are each disabled on their own, so all
            ' three list kinds are blocked.
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.Numbering.Bulleted = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.Numbering.Simple = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            DirectCast(control.Options, DevExpress.XtraRichEdit.RichEditControlOptionsBase).DocumentCapabilities.Numbering.MultiLevel = DevExpress.XtraRichEdit.DocumentCapability.Disabled
            ' Both the top-row and numeric-keypad 5 keys are removed, so Ctrl+5 no longer runs the
            ' control's built-in command from either key.
            control.RemoveShortcutKey(Keys.D5, Keys.Control)
            control.RemoveShortcutKey(Keys.NumPad5, Keys.Control)
        End Sub
    End Class
End Namespace
