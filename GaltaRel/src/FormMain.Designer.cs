namespace GaltaRel
{
    partial class FormMain
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMain));
            DevExpress.XtraGrid.GridLevelNode gridLevelNode2 = new DevExpress.XtraGrid.GridLevelNode();
            this.ModulesGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.NameGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.VersionGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.ProcessStatusGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.UrlZipGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.FilesPathGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.UpdateTypeGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.gridColumn1 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.AccionesGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.NotificationStatusRepositoryItemImageComboBox = new DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox();
            this.imageCollection1 = new DevExpress.Utils.ImageCollection(this.components);
            this.InstallationsGridControl = new DevExpress.XtraGrid.GridControl();
            this.InstallationBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.InstallationsGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.LicenseGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.NameInstallationGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.FolderPathInstallationGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.ribbonControl1 = new DevExpress.XtraBars.Ribbon.RibbonControl();
            this.InstallUnistallToolBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.StartServiceToolBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.StopServiceToolBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.SaveToolBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.AddInstallationToolBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.EditInstallationToolBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.DeleteInstallationToolBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.ribbonPage1 = new DevExpress.XtraBars.Ribbon.RibbonPage();
            this.ribbonPageGroup1 = new DevExpress.XtraBars.Ribbon.RibbonPageGroup();
            this.ribbonPage2 = new DevExpress.XtraBars.Ribbon.RibbonPage();
            this.ribbonPageGroup2 = new DevExpress.XtraBars.Ribbon.RibbonPageGroup();
            this.NotificationStatusUpdateRepositoryItemImageComboBox = new DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox();
            this.layoutControl1 = new DevExpress.XtraLayout.LayoutControl();
            this.Root = new DevExpress.XtraLayout.LayoutControlGroup();
            this.layoutControlItem1 = new DevExpress.XtraLayout.LayoutControlItem();
            ((System.ComponentModel.ISupportInitialize)(this.ModulesGridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.NotificationStatusRepositoryItemImageComboBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.imageCollection1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.InstallationsGridControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.InstallationBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.InstallationsGridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ribbonControl1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.NotificationStatusUpdateRepositoryItemImageComboBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.layoutControl1)).BeginInit();
            this.layoutControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.Root)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.layoutControlItem1)).BeginInit();
            this.SuspendLayout();
            // 
            // ModulesGridView
            // 
            this.ModulesGridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.NameGridColumn,
            this.VersionGridColumn,
            this.ProcessStatusGridColumn,
            this.UrlZipGridColumn,
            this.FilesPathGridColumn,
            this.UpdateTypeGridColumn,
            this.gridColumn1,
            this.AccionesGridColumn});
            this.ModulesGridView.GridControl = this.InstallationsGridControl;
            this.ModulesGridView.Name = "ModulesGridView";
            this.ModulesGridView.OptionsDetail.EnableMasterViewMode = false;
            this.ModulesGridView.OptionsDetail.SmartDetailExpand = false;
            this.ModulesGridView.OptionsDetail.SmartDetailExpandButtonMode = DevExpress.XtraGrid.Views.Grid.DetailExpandButtonMode.AlwaysEnabled;
            this.ModulesGridView.ViewCaption = "Módulos";
            this.ModulesGridView.CustomRowCellEdit += new DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventHandler(this.ModulesGridView_CustomRowCellEdit);
            // 
            // NameGridColumn
            // 
            this.NameGridColumn.Caption = "Nombre";
            this.NameGridColumn.FieldName = "Name";
            this.NameGridColumn.Name = "NameGridColumn";
            this.NameGridColumn.OptionsColumn.AllowEdit = false;
            this.NameGridColumn.Visible = true;
            this.NameGridColumn.VisibleIndex = 0;
            // 
            // VersionGridColumn
            // 
            this.VersionGridColumn.Caption = "Versión";
            this.VersionGridColumn.FieldName = "Version";
            this.VersionGridColumn.Name = "VersionGridColumn";
            this.VersionGridColumn.OptionsColumn.AllowEdit = false;
            this.VersionGridColumn.Visible = true;
            this.VersionGridColumn.VisibleIndex = 1;
            // 
            // ProcessStatusGridColumn
            // 
            this.ProcessStatusGridColumn.Caption = "Estatus del proceso";
            this.ProcessStatusGridColumn.FieldName = "ProcessStatus";
            this.ProcessStatusGridColumn.Name = "ProcessStatusGridColumn";
            this.ProcessStatusGridColumn.OptionsColumn.AllowEdit = false;
            // 
            // UrlZipGridColumn
            // 
            this.UrlZipGridColumn.Caption = "Url";
            this.UrlZipGridColumn.FieldName = "UrlZip";
            this.UrlZipGridColumn.Name = "UrlZipGridColumn";
            this.UrlZipGridColumn.OptionsColumn.AllowEdit = false;
            // 
            // FilesPathGridColumn
            // 
            this.FilesPathGridColumn.Caption = "Ruta de archivos";
            this.FilesPathGridColumn.FieldName = "FilesPath";
            this.FilesPathGridColumn.Name = "FilesPathGridColumn";
            this.FilesPathGridColumn.OptionsColumn.AllowEdit = false;
            this.FilesPathGridColumn.Visible = true;
            this.FilesPathGridColumn.VisibleIndex = 2;
            // 
            // UpdateTypeGridColumn
            // 
            this.UpdateTypeGridColumn.Caption = "Tipo de actualización";
            this.UpdateTypeGridColumn.FieldName = "UpdateType";
            this.UpdateTypeGridColumn.Name = "UpdateTypeGridColumn";
            this.UpdateTypeGridColumn.OptionsColumn.AllowEdit = false;
            // 
            // gridColumn1
            // 
            this.gridColumn1.Caption = "Información";
            this.gridColumn1.FieldName = "UpdateNotificationInfo.Message";
            this.gridColumn1.Name = "gridColumn1";
            this.gridColumn1.OptionsColumn.AllowEdit = false;
            this.gridColumn1.Visible = true;
            this.gridColumn1.VisibleIndex = 3;
            // 
            // AccionesGridColumn
            // 
            this.AccionesGridColumn.Caption = "Acciones";
            this.AccionesGridColumn.ColumnEdit = this.NotificationStatusRepositoryItemImageComboBox;
            this.AccionesGridColumn.FieldName = "UpdateNotificationInfo.NotificationStatus";
            this.AccionesGridColumn.Name = "AccionesGridColumn";
            this.AccionesGridColumn.Visible = true;
            this.AccionesGridColumn.VisibleIndex = 4;
            // 
            // NotificationStatusRepositoryItemImageComboBox
            // 
            this.NotificationStatusRepositoryItemImageComboBox.AutoHeight = false;
            this.NotificationStatusRepositoryItemImageComboBox.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.NotificationStatusRepositoryItemImageComboBox.LargeImages = this.imageCollection1;
            this.NotificationStatusRepositoryItemImageComboBox.Name = "NotificationStatusRepositoryItemImageComboBox";
            // 
            // imageCollection1
            // 
            this.imageCollection1.ImageStream = ((DevExpress.Utils.ImageCollectionStreamer)(resources.GetObject("imageCollection1.ImageStream")));
            this.imageCollection1.Images.SetKeyName(0, "apply_16x16.png");
            this.imageCollection1.Images.SetKeyName(1, "time2_16x16.png");
            this.imageCollection1.Images.SetKeyName(2, "download_16x16.png");
            this.imageCollection1.Images.SetKeyName(3, "cancel_16x16.png");
            // 
            // InstallationsGridControl
            // 
            this.InstallationsGridControl.DataSource = this.InstallationBindingSource;
            gridLevelNode2.LevelTemplate = this.ModulesGridView;
            gridLevelNode2.RelationName = "Modules";
            this.InstallationsGridControl.LevelTree.Nodes.AddRange(new DevExpress.XtraGrid.GridLevelNode[] {
            gridLevelNode2});
            this.InstallationsGridControl.Location = new System.Drawing.Point(12, 12);
            this.InstallationsGridControl.MainView = this.InstallationsGridView;
            this.InstallationsGridControl.MenuManager = this.ribbonControl1;
            this.InstallationsGridControl.Name = "InstallationsGridControl";
            this.InstallationsGridControl.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.NotificationStatusRepositoryItemImageComboBox,
            this.NotificationStatusUpdateRepositoryItemImageComboBox});
            this.InstallationsGridControl.Size = new System.Drawing.Size(773, 217);
            this.InstallationsGridControl.TabIndex = 4;
            this.InstallationsGridControl.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.InstallationsGridView,
            this.ModulesGridView});
            // 
            // InstallationBindingSource
            // 
            this.InstallationBindingSource.DataSource = typeof(CalmeNia.Entities.Instance);
            // 
            // InstallationsGridView
            // 
            this.InstallationsGridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.LicenseGridColumn,
            this.NameInstallationGridColumn,
            this.FolderPathInstallationGridColumn});
            this.InstallationsGridView.GridControl = this.InstallationsGridControl;
            this.InstallationsGridView.GroupCount = 1;
            this.InstallationsGridView.Name = "InstallationsGridView";
            this.InstallationsGridView.OptionsBehavior.AutoExpandAllGroups = true;
            this.InstallationsGridView.OptionsBehavior.Editable = false;
            this.InstallationsGridView.SortInfo.AddRange(new DevExpress.XtraGrid.Columns.GridColumnSortInfo[] {
            new DevExpress.XtraGrid.Columns.GridColumnSortInfo(this.LicenseGridColumn, DevExpress.Data.ColumnSortOrder.Ascending)});
            // 
            // LicenseGridColumn
            // 
            this.LicenseGridColumn.Caption = "licencia";
            this.LicenseGridColumn.FieldName = "License";
            this.LicenseGridColumn.Name = "LicenseGridColumn";
            this.LicenseGridColumn.Visible = true;
            this.LicenseGridColumn.VisibleIndex = 2;
            // 
            // NameInstallationGridColumn
            // 
            this.NameInstallationGridColumn.Caption = "Instancia";
            this.NameInstallationGridColumn.FieldName = "NameInstallation";
            this.NameInstallationGridColumn.Name = "NameInstallationGridColumn";
            this.NameInstallationGridColumn.Visible = true;
            this.NameInstallationGridColumn.VisibleIndex = 0;
            // 
            // FolderPathInstallationGridColumn
            // 
            this.FolderPathInstallationGridColumn.Caption = "Directorio";
            this.FolderPathInstallationGridColumn.FieldName = "FolderPathInstallation";
            this.FolderPathInstallationGridColumn.Name = "FolderPathInstallationGridColumn";
            this.FolderPathInstallationGridColumn.Visible = true;
            this.FolderPathInstallationGridColumn.VisibleIndex = 1;
            // 
            // ribbonControl1
            // 
            this.ribbonControl1.ExpandCollapseItem.Id = 0;
            this.ribbonControl1.Items.AddRange(new DevExpress.XtraBars.BarItem[] {
            this.ribbonControl1.ExpandCollapseItem,
            this.ribbonControl1.SearchEditItem,
            this.InstallUnistallToolBarButtonItem,
            this.StartServiceToolBarButtonItem,
            this.StopServiceToolBarButtonItem,
            this.SaveToolBarButtonItem,
            this.AddInstallationToolBarButtonItem,
            this.EditInstallationToolBarButtonItem,
            this.DeleteInstallationToolBarButtonItem});
            this.ribbonControl1.Location = new System.Drawing.Point(0, 0);
            this.ribbonControl1.MaxItemId = 8;
            this.ribbonControl1.Name = "ribbonControl1";
            this.ribbonControl1.Pages.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPage[] {
            this.ribbonPage1,
            this.ribbonPage2});
            this.ribbonControl1.Size = new System.Drawing.Size(797, 150);
            // 
            // InstallUnistallToolBarButtonItem
            // 
            this.InstallUnistallToolBarButtonItem.Caption = "Instalar/Desinstalar";
            this.InstallUnistallToolBarButtonItem.Id = 1;
            this.InstallUnistallToolBarButtonItem.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("InstallUnistallToolBarButtonItem.ImageOptions.Image")));
            this.InstallUnistallToolBarButtonItem.ImageOptions.LargeImage = ((System.Drawing.Image)(resources.GetObject("InstallUnistallToolBarButtonItem.ImageOptions.LargeImage")));
            this.InstallUnistallToolBarButtonItem.Name = "InstallUnistallToolBarButtonItem";
            this.InstallUnistallToolBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.InstallUnistallToolBarButtonItem_ItemClick);
            // 
            // StartServiceToolBarButtonItem
            // 
            this.StartServiceToolBarButtonItem.Caption = "Iniciar";
            this.StartServiceToolBarButtonItem.Id = 2;
            this.StartServiceToolBarButtonItem.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("StartServiceToolBarButtonItem.ImageOptions.Image")));
            this.StartServiceToolBarButtonItem.ImageOptions.LargeImage = ((System.Drawing.Image)(resources.GetObject("StartServiceToolBarButtonItem.ImageOptions.LargeImage")));
            this.StartServiceToolBarButtonItem.Name = "StartServiceToolBarButtonItem";
            this.StartServiceToolBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.StartServiceToolBarButtonItem_ItemClick);
            // 
            // StopServiceToolBarButtonItem
            // 
            this.StopServiceToolBarButtonItem.Caption = "Detener";
            this.StopServiceToolBarButtonItem.Id = 3;
            this.StopServiceToolBarButtonItem.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("StopServiceToolBarButtonItem.ImageOptions.Image")));
            this.StopServiceToolBarButtonItem.ImageOptions.LargeImage = ((System.Drawing.Image)(resources.GetObject("StopServiceToolBarButtonItem.ImageOptions.LargeImage")));
            this.StopServiceToolBarButtonItem.Name = "StopServiceToolBarButtonItem";
            this.StopServiceToolBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.StopServiceToolBarButtonItem_ItemClick);
            // 
            // SaveToolBarButtonItem
            // 
            this.SaveToolBarButtonItem.Caption = "Guardar";
            this.SaveToolBarButtonItem.Id = 4;
            this.SaveToolBarButtonItem.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("SaveToolBarButtonItem.ImageOptions.Image")));
            this.SaveToolBarButtonItem.ImageOptions.LargeImage = ((System.Drawing.Image)(resources.GetObject("SaveToolBarButtonItem.ImageOptions.LargeImage")));
            this.SaveToolBarButtonItem.Name = "SaveToolBarButtonItem";
            this.SaveToolBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.SaveToolBarButtonItem_ItemClick);
            // 
            // AddInstallationToolBarButtonItem
            // 
            this.AddInstallationToolBarButtonItem.Caption = "Agregar";
            this.AddInstallationToolBarButtonItem.Id = 5;
            this.AddInstallationToolBarButtonItem.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("AddInstallationToolBarButtonItem.ImageOptions.Image")));
            this.AddInstallationToolBarButtonItem.ImageOptions.LargeImage = ((System.Drawing.Image)(resources.GetObject("AddInstallationToolBarButtonItem.ImageOptions.LargeImage")));
            this.AddInstallationToolBarButtonItem.Name = "AddInstallationToolBarButtonItem";
            this.AddInstallationToolBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.AddInstallationToolBarButtonItem_ItemClick);
            // 
            // EditInstallationToolBarButtonItem
            // 
            this.EditInstallationToolBarButtonItem.Caption = "Editar";
            this.EditInstallationToolBarButtonItem.Id = 6;
            this.EditInstallationToolBarButtonItem.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("EditInstallationToolBarButtonItem.ImageOptions.Image")));
            this.EditInstallationToolBarButtonItem.ImageOptions.LargeImage = ((System.Drawing.Image)(resources.GetObject("EditInstallationToolBarButtonItem.ImageOptions.LargeImage")));
            this.EditInstallationToolBarButtonItem.Name = "EditInstallationToolBarButtonItem";
            this.EditInstallationToolBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.EditInstallationToolBarButtonItem_ItemClick);
            // 
            // DeleteInstallationToolBarButtonItem
            // 
            this.DeleteInstallationToolBarButtonItem.Caption = "Eliminar";
            this.DeleteInstallationToolBarButtonItem.Id = 7;
            this.DeleteInstallationToolBarButtonItem.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("DeleteInstallationToolBarButtonItem.ImageOptions.Image")));
            this.DeleteInstallationToolBarButtonItem.ImageOptions.LargeImage = ((System.Drawing.Image)(resources.GetObject("DeleteInstallationToolBarButtonItem.ImageOptions.LargeImage")));
            this.DeleteInstallationToolBarButtonItem.Name = "DeleteInstallationToolBarButtonItem";
            this.DeleteInstallationToolBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.DeleteInstallationToolBarButtonItem_ItemClick);
            // 
            // ribbonPage1
            // 
            this.ribbonPage1.Groups.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPageGroup[] {
            this.ribbonPageGroup1});
            this.ribbonPage1.Name = "ribbonPage1";
            this.ribbonPage1.Text = "General";
            // 
            // ribbonPageGroup1
            // 
            this.ribbonPageGroup1.ItemLinks.Add(this.SaveToolBarButtonItem);
            this.ribbonPageGroup1.ItemLinks.Add(this.AddInstallationToolBarButtonItem);
            this.ribbonPageGroup1.ItemLinks.Add(this.EditInstallationToolBarButtonItem);
            this.ribbonPageGroup1.ItemLinks.Add(this.DeleteInstallationToolBarButtonItem);
            this.ribbonPageGroup1.Name = "ribbonPageGroup1";
            this.ribbonPageGroup1.Text = "Instalaciones";
            // 
            // ribbonPage2
            // 
            this.ribbonPage2.Groups.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPageGroup[] {
            this.ribbonPageGroup2});
            this.ribbonPage2.Name = "ribbonPage2";
            this.ribbonPage2.Text = "Procesos";
            // 
            // ribbonPageGroup2
            // 
            this.ribbonPageGroup2.ItemLinks.Add(this.InstallUnistallToolBarButtonItem);
            this.ribbonPageGroup2.ItemLinks.Add(this.StartServiceToolBarButtonItem);
            this.ribbonPageGroup2.ItemLinks.Add(this.StopServiceToolBarButtonItem);
            this.ribbonPageGroup2.Name = "ribbonPageGroup2";
            this.ribbonPageGroup2.Text = "Servicio";
            // 
            // NotificationStatusUpdateRepositoryItemImageComboBox
            // 
            this.NotificationStatusUpdateRepositoryItemImageComboBox.AutoHeight = false;
            this.NotificationStatusUpdateRepositoryItemImageComboBox.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.NotificationStatusUpdateRepositoryItemImageComboBox.LargeImages = this.imageCollection1;
            this.NotificationStatusUpdateRepositoryItemImageComboBox.Name = "NotificationStatusUpdateRepositoryItemImageComboBox";
            // 
            // layoutControl1
            // 
            this.layoutControl1.Controls.Add(this.InstallationsGridControl);
            this.layoutControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.layoutControl1.Location = new System.Drawing.Point(0, 150);
            this.layoutControl1.Name = "layoutControl1";
            this.layoutControl1.Root = this.Root;
            this.layoutControl1.Size = new System.Drawing.Size(797, 241);
            this.layoutControl1.TabIndex = 1;
            this.layoutControl1.Text = "layoutControl1";
            // 
            // Root
            // 
            this.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.True;
            this.Root.GroupBordersVisible = false;
            this.Root.Items.AddRange(new DevExpress.XtraLayout.BaseLayoutItem[] {
            this.layoutControlItem1});
            this.Root.Name = "Root";
            this.Root.Size = new System.Drawing.Size(797, 241);
            this.Root.TextVisible = false;
            // 
            // layoutControlItem1
            // 
            this.layoutControlItem1.Control = this.InstallationsGridControl;
            this.layoutControlItem1.Location = new System.Drawing.Point(0, 0);
            this.layoutControlItem1.Name = "layoutControlItem1";
            this.layoutControlItem1.Size = new System.Drawing.Size(777, 221);
            this.layoutControlItem1.TextSize = new System.Drawing.Size(0, 0);
            this.layoutControlItem1.TextVisible = false;
            // 
            // FormMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(797, 391);
            this.Controls.Add(this.layoutControl1);
            this.Controls.Add(this.ribbonControl1);
            this.Name = "FormMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Instalaciones";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.Load += new System.EventHandler(this.FormMain_Load);
            ((System.ComponentModel.ISupportInitialize)(this.ModulesGridView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.NotificationStatusRepositoryItemImageComboBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.imageCollection1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.InstallationsGridControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.InstallationBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.InstallationsGridView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ribbonControl1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.NotificationStatusUpdateRepositoryItemImageComboBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.layoutControl1)).EndInit();
            this.layoutControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.Root)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.layoutControlItem1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.BindingSource InstallationBindingSource;
        private DevExpress.XtraBars.Ribbon.RibbonControl ribbonControl1;
        private DevExpress.XtraBars.Ribbon.RibbonPage ribbonPage1;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup ribbonPageGroup1;
        private DevExpress.XtraBars.BarButtonItem InstallUnistallToolBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem StartServiceToolBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem StopServiceToolBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem SaveToolBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem AddInstallationToolBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem EditInstallationToolBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem DeleteInstallationToolBarButtonItem;
        private DevExpress.XtraBars.Ribbon.RibbonPage ribbonPage2;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup ribbonPageGroup2;
        private DevExpress.XtraLayout.LayoutControl layoutControl1;
        private DevExpress.XtraGrid.GridControl InstallationsGridControl;
        private DevExpress.XtraGrid.Views.Grid.GridView InstallationsGridView;
        private DevExpress.XtraLayout.LayoutControlGroup Root;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem1;
        private DevExpress.XtraGrid.Columns.GridColumn NameInstallationGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn FolderPathInstallationGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn LicenseGridColumn;
        private DevExpress.XtraGrid.Views.Grid.GridView ModulesGridView;
        private DevExpress.XtraGrid.Columns.GridColumn NameGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn VersionGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn ProcessStatusGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn UrlZipGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn FilesPathGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn UpdateTypeGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn1;
        private DevExpress.XtraGrid.Columns.GridColumn AccionesGridColumn;
        private DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox NotificationStatusRepositoryItemImageComboBox;
        private DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox NotificationStatusUpdateRepositoryItemImageComboBox;
        private DevExpress.Utils.ImageCollection imageCollection1;
    }
}
