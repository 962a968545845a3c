' Builds a form that ties drawing carpets to cart lines on a configured layer, shows the result in
' lists and a grid, and drives AutoCAD hatching, warning symbols, zooming and spreadsheet export.
' The public sorted lists are shared state: the form passes itself to helpers such as
' myTools.refresh, drawNewLine and insertBlock, and its handlers read the lists back to fill and
' colour the controls. The form sets LSTV_Carpets.MultiSelect before a selection change to choose
' how that change is handled. Clicking a cart line turns it on and marks every carpet on that
' cart, and pressing the mouse on the carpet list turns it off so one carpet and its cart partners
' are marked.
Imports TORTERIO.TORTERIOAcadConn
Imports Autodesk.AutoCAD.ApplicationServices.Core

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class F_CarpetToCart

    ''' <summary>
    ''' Carpets on a cart, keyed by their Pos text; a carpet's Cart number is compared with the
    ''' number of the chosen line entry.
    ''' </summary>
    Public tOnLineCarpList As SortedList(Of String, myCarpet) = New SortedList(Of String, myCarpet)
    ''' <summary>
    ''' Carpets on more than one cart, keyed by Pos; they are shown orange and passed to hatching
    ''' and the double-load symbol.
    ''' </summary>
    Public tOnMultLineCarpList As SortedList(Of String, myCarpet) = New SortedList(Of String, myCarpet)
    ''' <summary>
    ''' Carpets on no cart, keyed by Pos; in this file only symbol creation reads it, while hatch
    ''' reload works out the same group from the other lists.
    ''' </summary>
    Public tOffLineCarpetList As SortedList(Of String, myCarpet) = New SortedList(Of String, myCarpet)
    ''' <summary>
    ''' Every carpet keyed by Pos; the source for the full carpet list and for carpet zooming.
    ''' </summary>
    Public tAllCarpList As SortedList(Of String, myCarpet) = New SortedList(Of String, myCarpet)
    ''' <summary>
    ''' Cart lines keyed by their integer number, used to zoom to a line.
    ''' </summary>
    Public tLineList As SortedList(Of Integer, myLine) = New SortedList(Of Integer, myLine)
    ''' <summary>
    ''' Carts without carpets, keyed by their number as text; the line zoom falls back to their
    ''' Position when the number is not a drawn line.
    ''' </summary>
    Public tEmptyCarts As SortedList(Of String, myCart) = New SortedList(Of String, myCart)

    ''' <summary>
    ''' Reference values handed to drawNewLine and emptied on each refresh.
    ''' </summary>
    Public tRefData As New Dictionary(Of String, String)

    ''' <summary>
    ''' Stored paths are put back only if their files still exist, so a moved or deleted file leaves
    ''' the box empty. The property grid edits the shared settings object directly.
    ''' </summary>
    Private Sub F_CarpetToCart_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Reflection.Assembly.GetExecutingAssembly().GetName().Name
        PG_Settings.SelectedObject = AppSettings.getSharedInstance
        Dim importPath = My.Settings.SheetPath
        Dim exportpath as string = MY.Settings.ExportPath
        If Not String.IsNullOrWhiteSpace(importPath) AndAlso My.Computer.FileSystem.FileExists(importPath) Then
            TXT_SheetPath.Text = importPath
        End If
        If Not String.IsNullOrWhiteSpace(exportPath) AndAlso My.Computer.FileSystem.FileExists(exportPath) Then
            TXT_ExportPath.Text = exportPath
        End If
    End Sub

    ''' <summary>
    ''' Only paths of existing files overwrite the stored settings; otherwise the previous value is
    ''' kept, and Save persists whatever is set.
    ''' </summary>
    Private Sub F_CarpetToCart_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Dim importPath As String = TXT_SheetPath.Text
        Dim exportPath As String = TXT_ExportPath.Text

        If Not String.IsNullOrWhiteSpace(importPath) AndAlso My.Computer.FileSystem.FileExists(importPath) Then
            My.Settings.SheetPath = importPath
        End If
        If Not String.IsNullOrWhiteSpace(exportPath) AndAlso My.Computer.FileSystem.FileExists(exportPath) Then
            My.Settings.ExportPath = exportPath
        End If
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' The dialog opens in the folder of the current path if that folder exists, otherwise at c:\.
    ''' </summary>
    Private Sub B_BrowseImport_Click(sender As Object, e As EventArgs) Handles B_BrowseImport.Click
        Dim initialDir As String = "c:\"
        If Not String.IsNullOrWhiteSpace(TXT_SheetPath.Text) Then
            Dim dir As String = IO.Path.GetDirectoryName(TXT_SheetPath.Text)
            Dim dirExists As Boolean = My.Computer.FileSystem.DirectoryExists(dir)
            If dirExists Then
                initialDir = dir
            End If
        End If
        Dim fBrowser As New OpenFileDialog() With {
        .Filter = "Work Sheet|*.xls;*.xlsx;*.xml;*.csv|Alle Dateien (*.*)|*.*",
        .FilterIndex = 1,
        .InitialDirectory = initialDir,
        .Multiselect = False}
        If fBrowser.ShowDialog = DialogResult.OK Then
            TXT_SheetPath.Text = fBrowser.FileName
        End If
    End Sub

    ''' <summary>
    ''' Four lists are emptied before refresh runs; a blank layer name stops the refresh. The vbCr
    ''' ends the _REGEN command line so AutoCAD runs it and redraws.
    ''' </summary>
    Private Sub B_Refresh_Click(sender As Object, e As EventArgs) Handles B_Refresh.Click
        tOnLineCarpList.Clear
        tAllCarpList.Clear
        tLineList.Clear
        tRefData.Clear
        If Not String.IsNullOrWhiteSpace(AppSettings.getSharedInstance.CartLine_Layername)
            myTools.refresh(Me, AppSettings.getSharedInstance.CartLine_Layername)
            TORTERIOAcConn.AcSendCommand("_REGEN" & vbCr)
        Else
            MsgBox("Kein Wagen-Linien-Layername definiert")
        End If
    End Sub

    ''' <summary>
    ''' Refreshing before drawing gives drawNewLine current data, and refreshing again afterwards
    ''' brings the new line into the lists.
    ''' </summary>
    Private Sub B_DrawLine_Click(sender As Object, e As EventArgs) Handles B_DrawLine.Click
        If Not String.IsNullOrWhiteSpace(AppSettings.getSharedInstance.CartLine_Layername) Then
            myTools.refresh(Me, AppSettings.getSharedInstance.CartLine_Layername)
            drawNewLine(Me,tRefData)
            myTools.refresh(Me, AppSettings.getSharedInstance.CartLine_Layername)
        Else
            MsgBox("Kein gültiger Wert für Wagen-Linienzug Layername in den Grundeinstellungen. Funktion abgebrochen.")
        End If
    End Sub

    Private Sub B_Edit_Click(sender As Object, e As EventArgs)
        If Not String.IsNullOrWhiteSpace(AppSettings.getSharedInstance.CartLine_Layername) Then
            editLine(AppSettings.getSharedInstance.CartLine_Layername, Me)
        Else
            MsgBox("Kein gültiger Wert für Wagen-Linienzug Layername in den Grundeinstellungen. Funktion abgebrochen.")
        End If
    End Sub

    ''' <summary>
    ''' The selected list entry itself is passed as the point to zoom to.
    ''' </summary>
    Private Sub B_ZoomPt_Click(sender As Object, e As EventArgs) Handles B_ZoomPt.Click
        If LB_EmptyVerts.SelectedIndex >= 0 Then
            Dim succ = zoomToObject("Point", Nothing, Nothing, "", LB_EmptyVerts.SelectedItem)
            If Not succ Then Return
        Else
            MsgBox("Kein gültiger Punkt gewählt. Funktion abgebrochen")
        End If
    End Sub

    ''' <summary>
    ''' Exactly one carpet must be selected; its first column text is the key looked up in
    ''' tAllCarpList.
    ''' </summary>
    Private Sub B_ZoomCarp_Click(sender As Object, e As EventArgs) Handles B_ZoomCarp.Click
        If LSTV_Carpets.SelectedIndices.Count = 1 Then
            Dim succ = zoomToObject("Carpet", tAllCarpList, Nothing, LSTV_Carpets.SelectedItems.Item(0).Text, Nothing)
            If Not succ Then Return
        Else
            MsgBox("Kein gültiger Teppich gewählt. Funktion abgebrochen")
        End If
    End Sub

    Private Sub B_ZoomLine_Click(sender As Object, e As EventArgs) Handles B_ZoomLine.Click
        If LB_Lines.SelectedIndex >= 0 Then
            ' The "(leer)" marker is stripped so only the cart number is left; e.g. "7 (leer)"
            ' gives "7". If 7 is not a drawn line, "7" is looked up among the empty carts and the
            ' view zooms to that cart's position.
            Dim tmpStr As String = LB_Lines.SelectedItem.ToString.Replace("(leer)", "").Trim
            If tLineList.ContainsKey(Integer.Parse(tmpStr))
                Dim succ = zoomToObject("Line",Nothing, tLineList, tmpStr, Nothing)
                If Not succ Then Return
            Elseif tEmptyCarts.ContainsKey(tmpStr)
                Dim succ = zoomToObject("Point",Nothing,Nothing, "", tEmptyCarts(tmpStr).Position)
                If Not succ Then Return
            Else
                MsgBox("Wagen nicht gefunden. Funktion abgebrochen")
            End If
        Else
            MsgBox("Kein gültiger Wagen gewählt. Funktion abgebrochen")
        End If
    End Sub

    ''' <summary>
    ''' The overwrite checkbox is passed to exportDGV; with a blank path the button does nothing and
    ''' gives no message.
    ''' </summary>
    Private Sub B_Export_Click(sender As Object, e As EventArgs) Handles B_Export.Click
        Dim sheetOW As Boolean = Check_Overwrite.Checked
        If Not String.IsNullOrWhiteSpace(TXT_ExportPath.Text) Then
            exportDGV(TXT_ExportPath.Text, DGV_Result, sheetOW)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same start folder rule as the import browse, and an open dialog, so the export
    ''' target is picked from existing files.
    ''' </summary>
    Private Sub B_BrowseExport_Click(sender As Object, e As EventArgs) Handles B_BrowseExport.Click
        Dim initialDir As String = "c:\"
        If Not String.IsNullOrWhiteSpace(TXT_ExportPath.Text) Then
            Dim dir As String = IO.Path.GetDirectoryName(TXT_ExportPath.Text)
            Dim dirExists As Boolean = My.Computer.FileSystem.DirectoryExists(dir)
            If dirExists Then
                initialDir = dir
            End If
        End If
        Dim fBrowser As New OpenFileDialog() With {
        .Filter = "Work Sheet|*.xls;*.xlsx;*.xml;*.csv|Alle Dateien (*.*)|*.*",
        .FilterIndex = 1,
        .InitialDirectory = initialDir,
        .Multiselect = False}
        If fBrowser.ShowDialog = DialogResult.OK Then
            TXT_ExportPath.Text = fBrowser.FileName
        End If
    End Sub

    ''' <summary>
    ''' With no valid selection the first entry is selected. MultiSelect is switched on so the
    ''' selection change raised below takes the multi-carpet branch of
    ''' LSTV_Carpets_SelectedIndexChanged.
    ''' </summary>
    Private Sub LB_Lines_MouseClick(sender As Object, e As MouseEventArgs) Handles LB_Lines.MouseClick
        If LB_Lines.Items.Count > 0 Then
            Dim selectedLineIndex As Integer = LB_Lines.SelectedIndex
            If selectedLineIndex < 0 OrElse selectedLineIndex > LB_Lines.Items.Count - 1 Then
                selectedLineIndex = 0
                LB_Lines.SelectedIndex = selectedLineIndex
            End If

            LSTV_Carpets.MultiSelect = True
            LSTV_Carpets.SelectedItems.Clear()
            Try
                ' Val reads the leading number and stops at the text after it, so "7 (leer)" gives
                ' 7.
                Dim selectedLineNR As Integer = Val(LB_Lines.SelectedItem.ToString)
                Dim carpetIndices As New List(Of Integer)

                ' Collects the list positions of all carpets whose Cart equals the chosen line
                ' number.
                For i As Integer = 0 To LSTV_Carpets.Items.Count - 1
                    Dim tmpCarp As String = LSTV_Carpets.Items.Item(i).Text
                    If tOnLineCarpList.ContainsKey(tmpCarp) Then
                        If tOnLineCarpList(tmpCarp).Cart = selectedLineNR Then
                            carpetIndices.Add(i)
                        End If
                    End If
                Next
                ' Only the earlier blue marks are reset, so red and orange colours set by
                ' reloadCarpetList stay.
                For Each lvi As ListViewItem In LSTV_Carpets.Items
                    If lvi.BackColor = Color.LightSteelBlue Then lvi.BackColor = Color.White
                Next
                For Each lstvIndex In carpetIndices
                    LSTV_Carpets.Items.Item(lstvIndex).BackColor = Color.LightSteelBlue
                Next
                ' The blue colours are set before this selection, because selecting raises
                ' SelectedIndexChanged, which collects the blue items. Only the first match is
                ' selected and scrolled into view.
                If carpetIndices.Count > 0 Then
                    LSTV_Carpets.Items(carpetIndices(0)).Selected = True
                    LSTV_Carpets.EnsureVisible(carpetIndices(0))
                End If
            Catch ex As Exception
                ' Errors are only written to debug output; the form shows no message.
                Debug.Print("selection error: " & ex.Message)
            Finally

            End Try
        End If
    End Sub

    ''' <summary>
    ''' MultiSelect decides the mode: false (set on mouse down) marks one carpet via
    ''' HighlightSingle; true (set by a line click) marks in orange every grid row whose carpet is
    ''' coloured blue in the list.
    ''' </summary>
    Private Sub LSTV_Carpets_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LSTV_Carpets.SelectedIndexChanged
        Dim selList As New List(Of String)
        If Not LSTV_Carpets.MultiSelect Then
            HighlightSingle() 
        Else
            For Each lvi As ListViewItem In LSTV_Carpets.Items
                If lvi.BackColor = Color.LightSteelBlue Then
                    Dim tmpVal As String = lvi.Text
                    If Not selList.Contains(tmpVal) Then selList.Add(tmpVal)
                End If
            Next

            Dim orangeLine As New DataGridViewCellStyle With {.BackColor = Color.FromArgb(255, 242, 204)}
            Dim defBGColor As New DataGridViewCellStyle With {.BackColor = Color.White}
            For Each dgvRow As DataGridViewRow In DGV_Result.Rows
                ' Column 1 holds the carpet name. Rows whose column 5 reads "Summe:" are total
                ' rows and keep their own style.
                If selList.Contains(dgvRow.Cells(1).Value.ToString) Then
                    dgvRow.DefaultCellStyle = orangeLine
                ElseIf Not dgvRow.Cells(5).Value.ToString.Trim = "Summe:" Then
                    dgvRow.DefaultCellStyle = defBGColor
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' MouseDown fires before the list changes its selection, so clearing the blue marks and
    ''' turning MultiSelect off here sends the coming selection change to the single-carpet path.
    ''' </summary>
    Private Sub LSTV_Carpets_MouseDown(sender As Object, e As MouseEventArgs) Handles LSTV_Carpets.MouseDown
        For Each lvi As ListViewItem In LSTV_Carpets.Items
            If lvi.BackColor = Color.LightSteelBlue Then lvi.BackColor = Color.White
        Next
        LSTV_Carpets.MultiSelect = False
    End Sub

    Private Sub B_InsertBlock_Click(sender As Object, e As EventArgs) Handles B_InsertBlock.Click
        insertBlock(Me)
    End Sub

    ''' <summary>
    ''' Marks the selected carpet's grid rows light red and the rows of other carpets on the same
    ''' cart orange. The matching cart entry is selected in LB_Lines. A carpet on no cart clears the
    ''' line selection and leaves the partner list empty, so only its own rows turn red.
    ''' </summary>
    Private Sub HighlightSingle()
        If LSTV_Carpets.Items.Count > 0 Then
            If LSTV_Carpets.MultiSelect Then LSTV_Carpets.MultiSelect = False
            If LSTV_Carpets.SelectedItems.Count > 0 Then
                Dim selectedCarp As String = LSTV_Carpets.SelectedItems(0).Text
                Dim sameCartCarps As New List(Of String)
                If tOnLineCarpList.ContainsKey(selectedCarp)
                    ' The cart number is compared as text. LB_Lines is matched only when an entry
                    ' equals the bare number, so an entry such as "7 (leer)" is not selected.
                    Dim tmpCart As String = tOnLineCarpList(selectedCarp).Cart.ToString
                    If LB_Lines.Items.Contains(tmpCart)
                        LB_Lines.SelectedItem = tmpCart
                    End If
                    For i As Integer = 0 To LSTV_Carpets.Items.Count - 1
                        Dim tmpCarp As String = LSTV_Carpets.Items(i).Text
                        If tOnLineCarpList.ContainsKey(tmpCarp)
                            If tOnLineCarpList(tmpCarp).Cart.ToString = tmpCart Then
                                ' The selected carpet is left out here so its rows reach the red
                                ' branch below; the orange test runs first in the row loop.
                                If Not sameCartCarps.Contains(tmpCarp) AndAlso tmpCarp <> selectedCarp Then sameCartCarps.Add(tmpCarp)
                            End If
                        End If
                    Next
                Else
                    LB_Lines.ClearSelected
                End If
                Dim orangeLine As New DataGridViewCellStyle With {.BackColor = Color.FromArgb(255, 242, 204)}
                Dim redLine As New DataGridViewCellStyle With {.BackColor = Color.FromArgb(252, 228, 214)}
                Dim defBGColor As New DataGridViewCellStyle With {.BackColor = Color.White}
                For Each dgvRow As DataGridViewRow In DGV_Result.Rows
                    If sameCartCarps.Contains(dgvRow.Cells(1).Value.ToString) Then
                        dgvRow.DefaultCellStyle = orangeLine
                    ElseIf dgvRow.Cells(1).Value.ToString = selectedCarp Then
                        dgvRow.DefaultCellStyle = redLine
                    ElseIf Not dgvRow.Cells(5).Value.ToString.Trim = "Summe:" Then
                        dgvRow.DefaultCellStyle = defBGColor
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The carpets on no cart are found here as every carpet that is in neither the single-cart nor
    ''' the multi-cart list.
    ''' </summary>
    Private Sub B_HatchReload_Click(sender As Object, e As EventArgs) Handles B_HatchReload.Click
        Dim offLineIDs As New ObjectIdCollection
        Dim multiLineIDs as New ObjectIdCollection
        For Each curCarp In tAllCarpList.Values
            ' offLineIDs collects carpets on no cart at all, and multiLineIDs carpets on several carts.
            ' refreshHatch receives them in that order.
            If Not tOnLineCarpList.ContainsKey(curCarp.Pos) AndAlso Not tOnMultLineCarpList.ContainsKey(curCarp.Pos)
                offLineIDs.Add(curCarp.ObjID)
            End If
        Next
        For Each curCarp in tOnMultLineCarpList.Values
            multiLineIDs.Add(curCarp.ObjID)
        Next
        refreshHatch(offLineIDs,multiLineIDs)
        ' Forces a redraw so the new hatches show at once.
        TORTERIOAcConn.AcSendCommand("_REGEN" & vbCr)
    End Sub

    Private Sub CHK_CarpNotInCart_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_CarpNotInCart.CheckedChanged
        reloadCarpetList()
    End Sub

    Private Sub CHK_CarpInCart_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_CarpInCart.CheckedChanged
        reloadCarpetList()
    End Sub

    ''' <summary>
    ''' The list is rebuilt from scratch on every checkbox change; both columns show the carpet's
    ''' Pos.
    ''' </summary>
    Private Sub reloadCarpetList()
        With LSTV_Carpets
            Dim carpIn As Boolean = CHK_CarpInCart.Checked
            Dim carpNotIn As Boolean = CHK_CarpNotInCart.Checked
            .Items.Clear()
            ' Both checked shows every carpet: orange if on several carts, red if on none.
            ' Both unchecked leaves the list empty.
            If carpIn And carpNotIn
                For Each curCarp In tAllCarpList.Values
                    Dim carpLVI As New ListViewItem(curCarp.Pos)
                    carpLVI.SubItems.Add(curCarp.Pos)
                    ' The orange check comes first, since refresh removes carpets on several carts
                    ' from tOnLineCarpList.
                    If tOnMultLineCarpList.ContainsKey(curCarp.Pos)
                        carpLVI.BackColor = Color.Orange
                    ElseIf Not tOnLineCarpList.ContainsKey(curCarp.Pos)
                        carpLVI.BackColor = Color.FromArgb(255, 128, 128)
                    End If
                    LSTV_Carpets.Items.Add(carpLVI)
                Next
            ElseIf Not carpIn And carpNotIn
                For Each curCarp In tAllCarpList.Values
                    If Not tOnLineCarpList.ContainsKey(curCarp.Pos) AndAlso Not tOnMultLineCarpList.ContainsKey(curCarp.Pos)
                        Dim carpLVI As New ListViewItem(curCarp.Pos)
                        carpLVI.SubItems.Add(curCarp.Pos)
                        If Not tOnLineCarpList.ContainsKey(curCarp.Pos)
                            carpLVI.BackColor = Color.FromArgb(255, 128, 128)
                        ElseIf tOnMultLineCarpList.ContainsKey(curCarp.Pos)
                            carpLVI.BackColor = Color.Orange
                        End If
                        LSTV_Carpets.Items.Add(carpLVI)
                    End If
                Next
            ElseIf carpIn And Not carpNotIn
                For Each curCarp In tOnLineCarpList.Values
                    Dim carpLVI As New ListViewItem(curCarp.Pos)
                    carpLVI.SubItems.Add(curCarp.Pos)
                    If tOnMultLineCarpList.ContainsKey(curCarp.Pos)
                        carpLVI.BackColor = Color.Orange
                    End If
                    LSTV_Carpets.Items.Add(carpLVI)
                Next
            End If
        End With
    End Sub

    Private Sub B_DeleteHatch_Click(sender As Object, e As EventArgs) Handles B_DeleteHatch.Click
        deleteHatch()
    End Sub

    ''' <summary>
    ''' Marks multi-loaded carpets with the double symbol (2), then carpets on no cart with the
    ''' missing-assignment symbol (1). An empty list is skipped.
    ''' </summary>
    Private Sub B_CreateSymbols_Click(sender As Object, e As EventArgs) Handles B_CreateSymbols.Click
        Dim multiLineIDs As New ObjectIdCollection
        Dim offLineIDs as New ObjectIdCollection
        ' Each group is sent to warningSymbol only if it has entries, with its own symbol number
        ' as the second argument.
        If tOnMultLineCarpList.Count > 0
            For Each curCarp In tOnMultLineCarpList.Values
                multiLineIDs.Add(curCarp.ObjID)
            Next
            warningSymbol(multiLineIDs,2,Nothing,1)
        End If
        If tOffLineCarpetList.Count > 0
            For Each curCarp in tOffLineCarpetList.Values
                offLineIDs.Add(curCarp.ObjID)
            Next
            warningSymbol(offLineIDs,1,Nothing,1)
        End If
    End Sub

End Class
