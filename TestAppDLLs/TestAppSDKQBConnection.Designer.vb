<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TestAppSDKQBConnection
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TestAppSDKQBConnection))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnTimeTrackingGet = New System.Windows.Forms.Button()
        Me.btnInvoiceAdd = New System.Windows.Forms.Button()
        Me.btnInvoiceGet = New System.Windows.Forms.Button()
        Me.btnCustomerAdd = New System.Windows.Forms.Button()
        Me.btnCustomerGet = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnCloseConnectionQB = New System.Windows.Forms.Button()
        Me.btnConnectQB = New System.Windows.Forms.Button()
        Me.linkConfigFilePath = New System.Windows.Forms.LinkLabel()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lvCompanyFiles = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnTimeTrackingAdd = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 43.31104!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 56.68896!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1095, 632)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(82, Byte), Integer))
        Me.Panel2.Controls.Add(Me.btnTimeTrackingAdd)
        Me.Panel2.Controls.Add(Me.btnTimeTrackingGet)
        Me.Panel2.Controls.Add(Me.btnInvoiceAdd)
        Me.Panel2.Controls.Add(Me.btnInvoiceGet)
        Me.Panel2.Controls.Add(Me.btnCustomerAdd)
        Me.Panel2.Controls.Add(Me.btnCustomerGet)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 276)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1089, 353)
        Me.Panel2.TabIndex = 1
        '
        'btnTimeTrackingGet
        '
        Me.btnTimeTrackingGet.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTimeTrackingGet.Location = New System.Drawing.Point(314, 22)
        Me.btnTimeTrackingGet.Name = "btnTimeTrackingGet"
        Me.btnTimeTrackingGet.Size = New System.Drawing.Size(243, 29)
        Me.btnTimeTrackingGet.TabIndex = 5
        Me.btnTimeTrackingGet.Text = "TimeTracking: Get Sample Code"
        Me.btnTimeTrackingGet.UseVisualStyleBackColor = True
        '
        'btnInvoiceAdd
        '
        Me.btnInvoiceAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInvoiceAdd.Location = New System.Drawing.Point(23, 157)
        Me.btnInvoiceAdd.Name = "btnInvoiceAdd"
        Me.btnInvoiceAdd.Size = New System.Drawing.Size(243, 29)
        Me.btnInvoiceAdd.TabIndex = 4
        Me.btnInvoiceAdd.Text = "Invoice: Add Sample Code"
        Me.btnInvoiceAdd.UseVisualStyleBackColor = True
        '
        'btnInvoiceGet
        '
        Me.btnInvoiceGet.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInvoiceGet.Location = New System.Drawing.Point(23, 122)
        Me.btnInvoiceGet.Name = "btnInvoiceGet"
        Me.btnInvoiceGet.Size = New System.Drawing.Size(243, 29)
        Me.btnInvoiceGet.TabIndex = 3
        Me.btnInvoiceGet.Text = "Invoice: Get Sample Code"
        Me.btnInvoiceGet.UseVisualStyleBackColor = True
        '
        'btnCustomerAdd
        '
        Me.btnCustomerAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCustomerAdd.Location = New System.Drawing.Point(23, 60)
        Me.btnCustomerAdd.Name = "btnCustomerAdd"
        Me.btnCustomerAdd.Size = New System.Drawing.Size(243, 29)
        Me.btnCustomerAdd.TabIndex = 1
        Me.btnCustomerAdd.Text = "Customer: Add Sample Code"
        Me.btnCustomerAdd.UseVisualStyleBackColor = True
        '
        'btnCustomerGet
        '
        Me.btnCustomerGet.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCustomerGet.Location = New System.Drawing.Point(23, 22)
        Me.btnCustomerGet.Name = "btnCustomerGet"
        Me.btnCustomerGet.Size = New System.Drawing.Size(243, 29)
        Me.btnCustomerGet.TabIndex = 2
        Me.btnCustomerGet.Text = "Customer: Get Sample Code"
        Me.btnCustomerGet.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Panel3, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 82.05128!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 17.94872!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(1089, 267)
        Me.TableLayoutPanel2.TabIndex = 2
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(82, Byte), Integer))
        Me.Panel3.Controls.Add(Me.btnCloseConnectionQB)
        Me.Panel3.Controls.Add(Me.btnConnectQB)
        Me.Panel3.Controls.Add(Me.linkConfigFilePath)
        Me.Panel3.Controls.Add(Me.btnDelete)
        Me.Panel3.Controls.Add(Me.btnAdd)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(3, 222)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1083, 42)
        Me.Panel3.TabIndex = 3
        '
        'btnCloseConnectionQB
        '
        Me.btnCloseConnectionQB.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCloseConnectionQB.Location = New System.Drawing.Point(420, 7)
        Me.btnCloseConnectionQB.Name = "btnCloseConnectionQB"
        Me.btnCloseConnectionQB.Size = New System.Drawing.Size(243, 29)
        Me.btnCloseConnectionQB.TabIndex = 7
        Me.btnCloseConnectionQB.Text = "Close connection to QuickBooks"
        Me.btnCloseConnectionQB.UseVisualStyleBackColor = True
        '
        'btnConnectQB
        '
        Me.btnConnectQB.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConnectQB.Location = New System.Drawing.Point(164, 7)
        Me.btnConnectQB.Name = "btnConnectQB"
        Me.btnConnectQB.Size = New System.Drawing.Size(243, 29)
        Me.btnConnectQB.TabIndex = 6
        Me.btnConnectQB.Text = "Connect to QuickBooks"
        Me.btnConnectQB.UseVisualStyleBackColor = True
        '
        'linkConfigFilePath
        '
        Me.linkConfigFilePath.AutoSize = True
        Me.linkConfigFilePath.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkConfigFilePath.LinkColor = System.Drawing.Color.Lime
        Me.linkConfigFilePath.Location = New System.Drawing.Point(17, 10)
        Me.linkConfigFilePath.Name = "linkConfigFilePath"
        Me.linkConfigFilePath.Size = New System.Drawing.Size(112, 18)
        Me.linkConfigFilePath.TabIndex = 5
        Me.linkConfigFilePath.TabStop = True
        Me.linkConfigFilePath.Text = "Config File Path"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(935, 9)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(132, 23)
        Me.btnDelete.TabIndex = 1
        Me.btnDelete.Text = "Delete Company File"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(785, 9)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(132, 23)
        Me.btnAdd.TabIndex = 0
        Me.btnAdd.Text = "Add Company File"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lvCompanyFiles)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1083, 213)
        Me.Panel1.TabIndex = 2
        '
        'lvCompanyFiles
        '
        Me.lvCompanyFiles.BackColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(82, Byte), Integer))
        Me.lvCompanyFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvCompanyFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvCompanyFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvCompanyFiles.ForeColor = System.Drawing.Color.White
        Me.lvCompanyFiles.FullRowSelect = True
        Me.lvCompanyFiles.HideSelection = False
        Me.lvCompanyFiles.Location = New System.Drawing.Point(0, 0)
        Me.lvCompanyFiles.MultiSelect = False
        Me.lvCompanyFiles.Name = "lvCompanyFiles"
        Me.lvCompanyFiles.Size = New System.Drawing.Size(1083, 213)
        Me.lvCompanyFiles.TabIndex = 1
        Me.lvCompanyFiles.TabStop = False
        Me.lvCompanyFiles.UseCompatibleStateImageBehavior = False
        Me.lvCompanyFiles.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Company Name"
        Me.ColumnHeader2.Width = 434
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Company Path"
        Me.ColumnHeader3.Width = 642
        '
        'btnTimeTrackingAdd
        '
        Me.btnTimeTrackingAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTimeTrackingAdd.Location = New System.Drawing.Point(314, 60)
        Me.btnTimeTrackingAdd.Name = "btnTimeTrackingAdd"
        Me.btnTimeTrackingAdd.Size = New System.Drawing.Size(243, 29)
        Me.btnTimeTrackingAdd.TabIndex = 6
        Me.btnTimeTrackingAdd.Text = "TimeTracking: Add Sample Code"
        Me.btnTimeTrackingAdd.UseVisualStyleBackColor = True
        '
        'TestAppSDKQBConnection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1095, 632)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TestAppSDKQBConnection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Test App SDKQBConnection"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lvCompanyFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents linkConfigFilePath As System.Windows.Forms.LinkLabel
    Friend WithEvents btnCustomerAdd As System.Windows.Forms.Button
    Friend WithEvents btnCustomerGet As System.Windows.Forms.Button
    Friend WithEvents btnInvoiceGet As System.Windows.Forms.Button
    Friend WithEvents btnConnectQB As System.Windows.Forms.Button
    Friend WithEvents btnCloseConnectionQB As System.Windows.Forms.Button
    Friend WithEvents btnInvoiceAdd As System.Windows.Forms.Button
    Friend WithEvents btnTimeTrackingGet As System.Windows.Forms.Button
    Friend WithEvents btnTimeTrackingAdd As Button
End Class
