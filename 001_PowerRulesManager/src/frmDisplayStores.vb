' Shows a read-only, single-column grid of store names and reports which one the user picks. The
' caller must assign StoresList before the form loads, because Load builds the grid and then fills
' it from that collection. OK raises StoreSelected with the name from the one selected row and
' closes the form. Cancel raises the same event with an empty string. Errors are caught by On
' Error handlers and shown in message boxes.
Option Explicit On

Imports System.Collections.ObjectModel

Imports C1.Win.C1FlexGrid

Imports ElnetoShared.CYSUtil

''' <summary>
''' Class returns list of stores.
''' </summary>
''' <remarks></remarks>
Public Class frmDisplayStores

    Public Event StoreSelected(ByVal storeName As String)
    ''' <summary>
    ''' Read only by FillGrid, which turns each item into one grid row with CStr.
    ''' </summary>
    Private m_storesList As Collection(Of Object)

    Public WriteOnly Property StoresList() As Collection(Of Object)
        Set(ByVal value As Collection(Of Object))
            m_storesList = value
        End Set
    End Property

    Private Sub frmDisplayStores_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Themes
        'Since the framework screws up the theme stuff, try this....
        YSUtil_SetTheme(Me)

        ' The grid must be set up before it is filled, since InitializeGrid cuts it back to the
        ' single header row that AddItem then appends after.
        InitializeGrid()
        FillGrid()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        On Error GoTo ErrHandler


        Dim selRows As RowCollection = grdStores.Rows.Selected
        ' With zero or several rows selected, a message is shown and the form stays open without
        ' raising the event.
        If selRows.Count <> 1 Then
            MsgBox("Exactly one row must be selected.", , "Power Rules Manager")
            Exit Sub
        Else
            Dim selRow As Row
            selRow = selRows(0)
            Dim storeName As String
            storeName = selRow(0)

            RaiseEvent StoreSelected(storeName)
        End If

        Me.Close()
        Exit Sub

ErrHandler:

        MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkCancel, "PowerRulesManager.frmDisplayStores.cmdOk")

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim storeName As String = ""
        ' An empty name tells listeners that no store was chosen.
        RaiseEvent StoreSelected(storeName)
        Me.Close()
    End Sub

    Private Function InitializeGrid() As Boolean
        On Error GoTo ErrHandler
        With grdStores
            .Clear(ClearFlags.UserData)
            .Cols.Count = 1
            .Rows.Count = 1
            ' Row 0 is the fixed header, so data rows start at row 1.
            .Rows.Fixed = 1

            .Cols(0).Caption = "Mailbox Name"
            .Cols(0).Name = "MailboxName"
            .Cols(0).Visible = True
            .Cols(0).DataType = GetType(String)
            .Cols(0).Width = 150
            .Cols(0).AllowEditing = False

            .ExtendLastCol = True
        End With

        Exit Function

ErrHandler:
        MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkCancel, "PowerRulesManager.InitializeGrid")
    End Function

    Private Function FillGrid() As Boolean
        On Error GoTo ErrHandler
        Dim I As Integer
        Dim rule As String

        FillGrid = False

        ' An empty collection leaves only the header row showing.
        For I = 0 To m_storesList.Count - 1
            rule = CStr(m_storesList.Item(I))
            grdStores.AddItem(rule)
        Next

        Exit Function

ErrHandler:
        MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkCancel, "PowerRulesManager.FillGrid")
    End Function

End Class
