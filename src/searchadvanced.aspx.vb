Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text

Partial Public Class Details
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Builds an advanced search form as a table of condition rows and turns the user's choices
    ''' into a text criteria string kept in session. Each row holds a field list, an operator list,
    ''' a value box and, in its last cell, either the And/Or connector or the add-condition link.
    ''' Session "TotalItems" holds the row count, so Page_Init rebuilds that many rows on every
    ''' request before postback data is applied. The field names and types come from the
    ''' pipe-separated "Datafields" request value, and the search click walks the rows in order to
    ''' build the criteria.
    ''' </summary>
    Private txtfieldvalue(100) As TextBox

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        ' The first request starts with one row; the Init timing and the row-number-based IDs let
        ' each rebuilt control pick up its posted value and view state.
        If Session("TotalItems") = Nothing Then
            Session.Add("TotalItems", 1)
        End If
        If CType(Session("TotalItems"), Int32) > 0 Then
            For icount As Int32 = 1 To Session("TotalItems")
                NewCondition(icount)
            Next icount
        End If
    End Sub

    Protected Sub uxNewCondition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uxNewCondition.Click
        ' The count is raised before the row is added so that the next Page_Init rebuilds this row
        ' too; the new row's number is the current row count plus one.
        Session.Add("TotalItems", Session("TotalItems") + 1)
        NewCondition(Table1.Rows.Count + 1)
    End Sub

    ''' <summary>
    ''' Each "Datafields" entry is expected as name&gt;type, for example
    ''' "Age&gt;int|Name&gt;varchar" gives items Age and Name. The types are stored as attributes
    ''' keyed by item index ("0", "1"), which is how DataFieldchanged and uxSearch_Click find the
    ''' type of the selected field.
    ''' </summary>
    Private Sub LoadDatafields(ByVal fieldList As DropDownList)
        Dim icount As Integer
        Dim sArr() As String = Split(Request("Datafields").Trim, "|")
        With fieldList
            .Items.Clear()
            For icount = 0 To UBound(sArr)
                .Items.Add(Split(sArr(icount), ">")(0))
                .Attributes.Add(icount.ToString, Split(sArr(icount), ">")(1))
            Next icount
        End With
    End Sub

    Private Sub BuildConditionList(ByVal conditionList As DropDownList, ByVal sAttributes As String)
        With conditionList
            .Items.Clear()
            ' Only the text before any "|" picks the operator set; a type outside both case lists
            ' leaves the operator list empty.
            Select Case Split(sAttributes, "|")(0).ToLower
                Case "numeric", "number", "int", "int32", "datetime", "decimal"
                    .Items.Add(" Equals To ")
                    ' Each item's value is the operator text inserted into the criteria, and
                    ' uxSearch_Click later matches on these exact padded strings.
                    .Items(.Items.Count - 1).Value = " = "
                    .Items.Add(" Not Equals To ")
                    .Items(.Items.Count - 1).Value = " <> "
                    .Items.Add(" > ")
                    .Items(.Items.Count - 1).Value = " > "
                    .Items.Add(" >= ")
                    .Items(.Items.Count - 1).Value = " >= "
                    .Items.Add(" < ")
                    .Items(.Items.Count - 1).Value = " < "
                    .Items.Add(" <= ")
                    .Items(.Items.Count - 1).Value = " <= "
                Case "varchar", "char", "string"
                    .Items.Add(" Equals To ")
                    .Items(.Items.Count - 1).Value = " = "
                    .Items.Add(" Not Equals To ")
                    .Items(.Items.Count - 1).Value = " <> "
                    .Items.Add(" Like ")
                    .Items(.Items.Count - 1).Value = " Like "
                    .Items.Add(" Not like ")
                    .Items(.Items.Count - 1).Value = " Not Like "
                    .Items.Add(" Contains ")
                    .Items(.Items.Count - 1).Value = " Contains "
            End Select
        End With
    End Sub

    Private Sub DataFieldchanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' "rowno" holds the zero-based table row index set in NewCondition, so the handler can
        ' find its sibling operator list.
        Dim intRowNo As Integer = CType(sender, DropDownList).Attributes("rowno")
        Dim sAtribute As String = _
           CType(Table1.Rows(intRowNo).Cells(0).Controls(0), DropDownList).Attributes(CType(Table1.Rows(intRowNo).Cells(0).Controls(0), DropDownList).SelectedIndex)

        Call BuildConditionList(CType(Table1.Rows(intRowNo).Cells(1).Controls(0), DropDownList), sAtribute)
    End Sub

    Protected Sub uxNewSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxNewSearch.Click
        ' Dropping the count makes the transferred page start again with a single row, and the
        ' field list is passed on so it can be rebuilt.
        Session.Remove("TotalItems")
        Server.Transfer("SearchAdvanced.aspx?Datafields=" & Request("Datafields"))
    End Sub

    Private Function SqlText(ByVal value As String) As String
        ' Doubles single quotes so the value stays inside its quoted literal; for example O'Brien
        ' becomes O''Brien.
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    Private Function SqlNumber(ByVal value As String) As String
        Dim number As Decimal
        ' Parsing uses the invariant culture, so " 42 " becomes 42 and 2.50 stays 2.50, while
        ' "1,5" or "abc" fail and give NULL.
        If Decimal.TryParse(value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, number) Then
            Return number.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return "NULL"
    End Function

    Protected Sub uxSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxSearch.Click
        Dim strScript As String
        Dim sb As New StringBuilder()
        Dim strFieldType As String

        For icount As Integer = 0 To Table1.Rows.Count - 1

            ' Here, we take the hidden data which contains the data field type such as string, integer value.
            strFieldType = CType(Table1.Rows(icount).Cells(0).Controls(0), DropDownList).Attributes(CType(Table1.Rows(icount).Cells(0).Controls(0), DropDownList).SelectedIndex)
            ' Based on the data choosen by the user we apped that many characters in our building criteria.
            sb.Append(" a.[" + CType(Table1.Rows(icount).Cells(0).Controls(0), DropDownList).SelectedItem.ToString.Replace("]", "]]") + "] ")
            ' The appended operator carries its own padding plus one space; for a Name field with
            ' Like and value Sm the row yields " a.[Name]  Like  'Sm%'".
            sb.Append(CType(Table1.Rows(icount).Cells(1).Controls(0), DropDownList).SelectedValue + " ")
            Select Case strFieldType.ToLower
                Case "varchar", "char", "string"
                    Select Case CType(Table1.Rows(icount).Cells(1).Controls(0), DropDownList).SelectedValue
                        Case " = ", " <> "
                            sb.Append("'" + SqlText(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text) + "'")
                        Case " Like "
                            ' Like and Not Like both append a trailing % only, so they match
                            ' values that start with the entered text.
                            sb.Append("'" + SqlText(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text) + "%'")
                        Case " Not Like "
                            sb.Append("'" + SqlText(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text) + "%'")
                        Case " Contains "
                            ' The text just appended is " Contains " plus a space, 11 characters;
                            ' removing the last 10 leaves one space, so " Like " replaces the
                            ' operator and the value is wrapped in % on both sides.
                            sb.Remove(sb.Length - 10, 10)
                            sb.Append(" Like ")
                            sb.Append("'%" + SqlText(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text) + "%'")
                    End Select
                Case "numeric", "number", "int", "decimal", "int32"
                    Select Case CType(Table1.Rows(icount).Cells(1).Controls(0), DropDownList).SelectedValue
                        Case " = ", " <> "
                            sb.Append(SqlNumber(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text))
                        Case " > "
                            sb.Append(SqlNumber(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text))
                        Case " >= "
                            sb.Append(SqlNumber(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text))
                        Case " < "
                            sb.Append(SqlNumber(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text))
                        Case " <= "
                            sb.Append(SqlNumber(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text))
                    End Select
                Case "datetime"
                    Select Case CType(Table1.Rows(icount).Cells(1).Controls(0), DropDownList).SelectedValue
                        Case " = ", " <> "
                            sb.Append("'" + SqlText(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text) + "' ")
                        Case " > "
                            sb.Append("'" + SqlText(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text) + "' ")
                        Case " >= "
                            sb.Append("'" + SqlText(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text) + "' ")
                        Case " < "
                            sb.Append("'" + SqlText(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text) + "' ")
                        Case " <= "
                            sb.Append("'" + SqlText(CType(Table1.Rows(icount).Cells(2).Controls(0), TextBox).Text) + "' ")
                    End Select
            End Select
            ' Rows before the last carry the And/Or list in their fourth cell, while the last row
            ' holds the add-condition link, so no connector follows the final condition.
            If icount <> Table1.Rows.Count - 1 Then
                sb.Append(" " + CType(Table1.Rows(icount).Cells(3).Controls(0), DropDownList).Text + " ")
            End If
        Next icount
        Session.Remove("globalSearchCriteria")
        ' The criteria reaches the next page only through this session key, and the count is
        ' cleared so a later visit starts with one row.
        Session.Add("globalSearchCriteria", sb.ToString)
        Session.Remove("TotalItems")
        ' CloseFormOK is a client-side function the page markup must provide, and it runs once
        ' this response loads.
        strScript = "<script language='javascript' type='text/javascript'>CloseFormOK();</script>"
        ClientScript.RegisterStartupScript(Me.Page.GetType(), "PopupScript", strScript)

    End Sub

    ''' <summary>
    ''' currentRow is one-based and only forms the control IDs, which must match between requests,
    ''' while "rowno" and the cell lookups use the table's zero-based index.
    ''' </summary>
    Private Sub NewCondition(ByVal currentRow As Integer)

        Table1.Rows.Add(New TableRow)
        Table1.Rows(Table1.Rows.Count - 1).Cells.Add(New TableCell)

        Dim dataFieldList As New DropDownList
        With dataFieldList
            .AutoPostBack = True
            .ID = "uxDataField" & currentRow
            ' Stores the zero-based index of the row just added, which is one less than currentRow
            ' when rows are built in order.
            .Attributes.Add("rowno", Table1.Rows.Count - 1)
            AddHandler .SelectedIndexChanged, AddressOf DataFieldchanged
        End With
        Call LoadDatafields(dataFieldList)
        Table1.Rows(Table1.Rows.Count - 1).Cells(0).Controls.Add(dataFieldList)

        Table1.Rows(Table1.Rows.Count - 1).Cells.Add(New TableCell)
        Table1.Rows(Table1.Rows.Count - 1).Cells(1).Controls.Add(New DropDownList)
        CType(Table1.Rows(Table1.Rows.Count - 1).Cells(1).Controls(0), DropDownList).ID = "uxCondition" & currentRow
        ' Attributes("0") is the type of the first field, matching the field list's default
        ' selection until the user picks another field.
        Call BuildConditionList(CType(Table1.Rows(Table1.Rows.Count - 1).Cells(1).Controls(0), DropDownList), CType(Table1.Rows(Table1.Rows.Count - 1).Cells(0).Controls(0), DropDownList).Attributes("0"))

        Table1.Rows(Table1.Rows.Count - 1).Cells.Add(New TableCell)
        Table1.Rows(Table1.Rows.Count - 1).Cells(2).Controls.Add(New TextBox)
        CType(Table1.Rows(Table1.Rows.Count - 1).Cells(2).Controls(0), TextBox).ID = "uxfv" & currentRow

        ' When current criteria is not the first one we move the
        ' [Add Another Condition] link to the current row and add a drop down
        ' list containing the [And] and [Or] operator to the previous row
        ' (where the link was previously displayed).
        If currentRow > 1 Then
            Table1.Rows(Table1.Rows.Count - 1).Cells.Add(New TableCell)
            ' Adding the existing link to this row takes it out of the previous row's fourth cell,
            ' leaving that cell free for the connector list below.
            Table1.Rows(Table1.Rows.Count - 1).Cells(3).Controls.Add(uxNewCondition)

            Dim connectorList As New DropDownList
            connectorList.ID = "uxCon" & currentRow
            connectorList.Items.Add("And")
            connectorList.Items.Add("Or")
            ' The connector sits in the row above, so each connector joins that row's condition to
            ' the one after it.
            Table1.Rows(Table1.Rows.Count - 2).Cells(3).Controls.Add(connectorList)
        Else
            ' Just one criteria we add the [Add Another Condition] link.
            Table1.Rows(Table1.Rows.Count - 1).Cells.Add(New TableCell)
            Table1.Rows(Table1.Rows.Count - 1).Cells(3).Controls.Add(uxNewCondition)
        End If

        ' Every row gets a validator named after its value box, so an empty value stops the form
        ' from being submitted and its message names the row.
        Dim valueValidator As New RequiredFieldValidator
        With valueValidator
            .ID = "uxfv" & currentRow & "ReqExp"
            .ControlToValidate = CType(Table1.Rows(Table1.Rows.Count - 1).Cells(2).Controls(0), TextBox).UniqueID
            .ErrorMessage = "Data is not entered for row No. " & currentRow
            .Display = ValidatorDisplay.None
        End With
        uxValidationPlaceHolder.Controls.Add(valueValidator)

    End Sub

End Class
