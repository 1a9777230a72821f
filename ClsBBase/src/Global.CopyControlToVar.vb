' Copies values between user-interface controls and program variables, covering Windows Forms, WPF
' and ASP.NET web controls as well as several custom user controls. The private dispatcher reads a
' control chosen by its runtime type name and converts what it reads to the variable's current
' runtime type. It also builds an SQL-formatted string from the same input through DBFunct.
' BindControl_TextBox is the typed entry point for Windows Forms text boxes: it boxes the string
' into an Object, calls the copy routine for the requested direction, and writes the boxed result
' back to the caller's variable.
Imports ClsB_Base
Imports System.Data.OleDb
Imports iTextSharp.text
Imports iTextSharp.text.html
Imports iTextSharp.text.pdf
Imports System.Data.SqlClient
Imports System.Web

Partial Public Module [Global]

    ''' <summary>
    ''' Variable must not be Nothing, because its GetType is read first and its runtime type sets
    ''' the conversion target. Matching uses exact full type names, so a subclass of a listed
    ''' control falls through to Case Else.
    ''' </summary>
    Private Sub BindControl_CopyControlToVar(ByRef Variable As Object, ByRef Control As Object, Optional ByVal MaxLength As Integer = 0, Optional ByVal Param As String = "")
        Dim s As String
        Dim sVarType As String
        Dim sCtlType As String

        ' The runtime type name is the conversion target; for example, a variable currently
        ' holding an Integer gives "System.Int32", and the control text is converted toward that
        ' type.
        sVarType = Variable.GetType.ToString
        sCtlType = Control.GetType.ToString

        Select Case sCtlType
            Case "System.Windows.Forms.TextBox", "System.Windows.Controls.TextBox"
                ' Truncation happens before conversion: with MaxLength 3 the text "Hello" becomes
                ' "Hel", while 0 or a negative value keeps the whole text.
                s = Control.Text : If MaxLength > 0 Then s = Left(s, MaxLength)
                ' If ConvertStringToObject throws, Variable keeps its previous value and the
                ' exception is swallowed. If only ConvertSQL throws, Variable has already been
                ' updated.
                Try
                    Variable = ConvertStringToObject(s, sVarType)
                    s = DBFunct.ConvertSQL(s, sVarType, False)
                Catch ex As Exception
                    s = ""
                End Try
            Case "System.Windows.Forms.ComboBox"
                s = Form.GetComboBox_Value(Control, True) : If MaxLength > 0 Then s = Left(s, MaxLength)
                Variable = ConvertStringToObject(s, sVarType)
                s = DBFunct.ConvertSQL(s, sVarType, False)
            Case "System.Windows.Forms.DateTimePicker"
                ' A time-format picker stores the full value. Every other format first passes the
                ' value through ConvDD_SoloData, and the SQL string is built from that same
                ' processed value.
                If Control.Format = System.Windows.Forms.DateTimePickerFormat.Time Then
                    Variable = Control.value
                    s = DBFunct.CSQL(Control.value, ConvSQL.DATE_CV, False)
                Else
                    Variable = ConvDD_SoloData(CDate(Control.value))
                    s = DBFunct.CSQL(ConvDD_SoloData(CDate(Control.value)), ConvSQL.DATE_CV, False)
                End If

            Case "System.Windows.Controls.ComboBox"
                s = Form.GetComboBox_Value(Control, True) : If MaxLength > 0 Then s = Left(s, MaxLength)
                Variable = ConvertStringToObject(s, sVarType)
                s = DBFunct.ConvertSQL(s, sVarType, False)
            Case "ClsB_BaseUC.UCWPF_Date"
                Variable = ConvDD_SoloData(CDate(Control.DateValue))
                s = DBFunct.CSQL(ConvDD_SoloData(CDate(Control.DateValue)), ConvSQL.DATE_CV, False)
            ' These controls convert through Conv to Date, so the variable's current type is not
            ' used as the target here.
            Case "ClsB_BaseUC_Gruppi.UCWPF_DateTime", "ClsB_BaseUC.UCWPF_Time"
                Variable = Conv(Control.DateTimeValue, VariantType.Date, "")
                s = DBFunct.CSQL(Control.DateTimeValue, ConvSQL.DATE_CV, False)
            Case "System.Windows.Forms.CheckBox"
                Variable = ConvertStringToObject(Control.Checked, sVarType)
                s = DBFunct.ConvertSQL(Control.Checked, sVarType, False)
            Case "System.Windows.Controls.CheckBox"
                ' IsChecked is a nullable Boolean, so an indeterminate WPF check box passes
                ' Nothing to the conversion.
                Variable = ConvertStringToObject(Control.IsChecked, sVarType)
                s = DBFunct.ConvertSQL(Control.IsChecked, sVarType, False)
            Case "FennoLioForm.LinkTable", "ClsB_BaseUC.UCWPF_LinkTable"
                ' Only the code text box TxtCod is read from the link-table controls.
                Variable = ConvertStringToObject(Control.TxtCod.Text, sVarType)
                s = DBFunct.ConvertSQL(Control.TxtCod.Text, sVarType, False)
            Case "FennoLioForm.SuperRadioButton", "ClsB_BaseUC.UCWPF_RadioButton"
                Variable = ConvertStringToObject(Control.SelectedIndex, sVarType)
                s = DBFunct.ConvertSQL(Control.SelectedIndex, sVarType, False)
            Case "FennoLioForm.SuperText", "ClsB_BaseUC.UCWPF_SuperText"
                Variable = ConvertStringToObject(Control.TextBase, sVarType)
                s = DBFunct.ConvertSQL(Control.TextBase, sVarType, False)
            Case "FennoLioForm.SuperListBox"
                Try
                    ' Variable must be a collection exposing Add. It is emptied first and then
                    ' refilled. Any failure is swallowed, so Variable can be left with only the
                    ' items added before the failure.
                    ClearCollection(Variable)
                    For Each vo As Object In Control.ListBoxSelez.Items
                        Variable.Add(vo)
                    Next
                    s = ""
                Catch ex As Exception

                End Try
            Case "System.Windows.Controls.ListBox"
                Try
                    ClearCollection(Variable)
                    ' All items in the list are copied, not just the selected ones.
                    For Each vo As Object In Control.Items
                        ' When MaxLength is positive, each item becomes a string of at most
                        ' MaxLength characters, so non-string items are stored as strings.
                        If MaxLength > 0 Then vo = Conv(Mid(Conv(vo, VariantType.String, ""), 1, MaxLength), VariantType.String, "")
                        Variable.Add(vo)
                    Next
                    s = ""
                Catch ex As Exception

                End Try
            Case "System.Web.UI.WebControls.TextBox"
                s = Control.Text : If MaxLength > 0 Then s = Left(s, MaxLength)
                Variable = ConvertStringToObject(s, sVarType)
                s = DBFunct.ConvertSQL(s, sVarType, False)
            Case "System.Windows.Controls.PasswordBox"
                s = Control.Password : If MaxLength > 0 Then s = Left(s, MaxLength)
                Try
                    Variable = ConvertStringToObject(s, sVarType)
                    s = DBFunct.ConvertSQL(s, sVarType, False)
                Catch ex As Exception
                    s = ""
                End Try
            Case "System.Web.UI.WebControls.DropDownList", "System.Web.UI.WebControls.ListBox"
                s = Form.GetComboBox_Value(Control, True) : If MaxLength > 0 Then s = Left(s, MaxLength)
                Variable = ConvertStringToObject(s, sVarType)
                s = DBFunct.ConvertSQL(s, sVarType, False)
            Case "System.Web.UI.WebControls.RadioButtonList"
                Variable = ConvertStringToObject(Control.SelectedIndex, sVarType)
                s = DBFunct.ConvertSQL(Control.SelectedIndex, sVarType, False)
            Case "System.Web.UI.WebControls.CheckBox"
                Variable = ConvertStringToObject(Control.Checked, sVarType)
                s = DBFunct.ConvertSQL(Control.Checked, sVarType, False)
            Case "System.Web.UI.WebControls.Calendar"
                Variable = ConvertStringToObject(Control.SelectedDate, sVarType)
                s = DBFunct.ConvertSQL(Control.SelectedDate, sVarType, False)
            Case "ASP.DataOra_ascx"
                Variable = ConvertStringToObject(Control.DataOra, sVarType)
                s = DBFunct.ConvertSQL(Control.DataOra, sVarType, False)
            Case "ASP.CodDescr_ascx"
                ' Param "D" selects the description; any other Param value selects the code.
                If Param = "D" Then
                    Variable = ConvertStringToObject(Control.Descrizione, sVarType)
                    s = DBFunct.ConvertSQL(Control.Descrizione, sVarType, False)
                Else
                    Variable = ConvertStringToObject(Control.Codice, sVarType)
                    s = DBFunct.ConvertSQL(Control.Codice, sVarType, False)
                End If
            Case "ASP.Quantita_ascx"
                ' These user controls assign their property directly, with no conversion to the
                ' variable's type.
                Variable = Control.Quantita
            Case "ASP.Prezzo_ascx"
                Variable = Control.Prezzo
            Case "ASP.Immagine_ascx"
                Variable = Control.ImageURL
            Case "ASP.SelezioneLingua_ascx"
                Variable = Control.GetLanguage

            Case Else

                ' Param "UC" stores the control object itself. Otherwise Text is read late-bound,
                ' which raises an exception for a control that has no Text member.
                If Param = "UC" Then
                    Variable = Control
                Else
                    Variable = ConvertStringToObject(Control.Text, sVarType)
                    s = DBFunct.ConvertSQL(Control.Text, sVarType, False)
                End If

        End Select

    End Sub


    ''' <summary>
    ''' Input copies the variable into the control, and any other mode copies the control into the
    ''' variable. The string is boxed into an Object because the inner routines take ByRef Object
    ''' and may replace the value.
    ''' </summary>
    Public Sub BindControl_TextBox(ByVal Verso As GlobalIOMode, ByRef Variable As String, ByRef Control As System.Windows.Forms.TextBox, Optional ByVal MaxLength As Integer = 0, Optional ByVal Param As String = "")
        Dim o As Object

        If Verso = GlobalIOMode.Input Then
            o = Variable
            BindControl_TextBox_CopyVarToControl(o, Control, MaxLength, Param)
            Variable = o
        Else
            o = Variable
            BindControl_TextBox_CopyControlToVar(o, Control, MaxLength, Param)
            Variable = o
        End If
    End Sub

    ''' <summary>
    ''' Control.MaxLength is set only for a positive limit, so any existing limit otherwise stays in
    ''' place. The text comes from Conv to String with an empty default. Any exception is swallowed,
    ''' which leaves the control unchanged.
    ''' </summary>
    Private Sub BindControl_TextBox_CopyVarToControl(ByRef Variable As Object, ByRef Control As System.Windows.Forms.TextBox, Optional ByVal MaxLength As Integer = 0, Optional ByVal Param As String = "")
        Try
            Dim sVarType As String
            If Variable IsNot Nothing Then sVarType = Variable.GetType.ToString
            If MaxLength > 0 Then Control.MaxLength = MaxLength
            Control.Text = Conv(Variable, VariantType.String, "")
        Catch ex As Exception
        End Try
    End Sub


End Module
