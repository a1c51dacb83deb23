''' <summary>
''' A DevExpress bar manager that resolves and caches its FRM__CHIL owner form and disables user
''' customization. It warns at design time about bars that are not NTS types, supplies
''' NTSCustomizationForm, and sends every item click to a form script. NTSBar and NTSBarButtonItem
''' reach the form through FrmParent. The ToolTipController created here is disposed together with
''' the manager.
''' </summary>
Public Class NTSBarManager
    Inherits DevExpress.XtraBars.BarManager
    Private oParent As FRM__CHIL = Nothing

    Public ReadOnly Property FrmParent() As FRM__CHIL
        Get
            If oParent Is Nothing Then
                ' A form whose type name contains "SytaVan.FRM" is used directly; otherwise
                ' the form that contains the control is used. The result is cached after the
                ' first read.
                If MyBase.Form.GetType().ToString.IndexOf("SytaVan.FRM") > -1 Then
                    oParent = MyBase.Form
                Else
                    oParent = MyBase.Form.FindForm
                End If
            End If
            Return oParent
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        Me.ToolTipController = New DevExpress.Utils.ToolTipController()
        Me.AllowCustomization = False
        AddHandler Me.CreateToolbar, AddressOf Me_CreateToolbar
        AddHandler Me.CreateCustomizationForm, AddressOf Me_CreateCustomizationForm
        AddHandler Me.ItemClick, AddressOf Me_ItemClick
    End Sub

    Private Sub Me_CreateToolbar(ByVal sender As Object, ByVal e As DevExpress.XtraBars.CreateToolbarEventArgs)
        'Gestione della creazione di una toolbar
        If e.Bar.GetType().ToString().ToUpper().IndexOf("NTSBAR") = -1 And Me.DesignMode Then
            MsgBox("ATTENZIONE: la toolbar (o il menu) '" & e.Bar.BarName.ToString & "' di tipo '" & e.Bar.GetType().ToString() & "' non è di tipo NTS: SOSTITUIRLA!!!!!!!!!!!", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub Me_CreateCustomizationForm(ByVal sender As Object, ByVal e As DevExpress.XtraBars.CreateCustomizationFormEventArgs)
        ' Any customization form requested is always the project's own, built around this manager.
        e.CustomizationForm = New NTSCustomizationForm(Me)
    End Sub

    Private Sub Me_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        'Evento collegato all'item della toolbar
        If Not (Me Is Nothing) Then
            ' The script name is the item's Name plus "_Click"; for example, an item "tlbSalva"
            ' runs "tlbSalva_Click". The manager is passed as sender.
            Me.FrmParent.NTSScriptExec(e.Item.Name & "_Click", Me, Nothing)
        End If
    End Sub


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Me.ToolTipController.Dispose()
            Me.ToolTipController = Nothing

            RemoveHandler MyBase.CreateToolbar, AddressOf Me_CreateToolbar
            RemoveHandler MyBase.CreateCustomizationForm, AddressOf Me_CreateCustomizationForm
            RemoveHandler MyBase.ItemClick, AddressOf Me_ItemClick
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
