/*
 * Loads the saved installations, gives each module the update notification stored under its
 * instance's licence, and binds the list to a master-detail grid whose detail level shows modules.
 * Ribbon buttons add, edit and delete instances in that in-memory list. Save writes the list back
 * and then writes the notification entries, grouped by licence. Other buttons install, uninstall,
 * start and stop a service through ServiceManager and wait for its state to change. The other
 * handlers use the list and helper fields that Load fills, so Load has to run first.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using GaltaRel.Forms.Installations;
using CalmeNia.Business.Persistence;
using CalmeNia.Business.Service;
using CalmeNia.Entities;
using CalmeNia.Entities.Notification;
using CalmeNia.Enums;
using DevExpress.XtraBars;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Views.Grid;

namespace GaltaRel
{
    public partial class FormMain : Form
    {
        /// <summary>
        /// The grid shows this same list. Add and delete change it directly and then refresh the
        /// binding. Nothing reaches storage until Save runs.
        /// </summary>
        private List<Instance> installations;
        /// <summary>
        /// Reads the installation list in Load and writes it back in the Save handler.
        /// </summary>
        private Instances instances;
        /// <summary>
        /// Reads and saves notification entries, keyed by licence.
        /// </summary>
        private UpdateNotification UpdateNotificationBAL;
        public FormMain()
        {
            InitializeComponent();
        }

        /// <summary>
        /// If any step throws, the remaining steps are skipped and only a message is shown, so the
        /// grid binding or the combo items may be left unset.
        /// </summary>
        private void FormMain_Load(object sender, EventArgs e)
        {
            try
            {
                instances = new Instances();
                installations = instances.Deserialize();
                UpdateNotificationBAL = new UpdateNotification();

                foreach (var iInstance in installations)
                {
                    // Instances with no modules are skipped, so no notification read is made for
                    // their licence.
                    if (iInstance.Modules.Any())
                    {
                        // This runs one read per instance. Two instances that share a licence each
                        // read the same set of entries.
                        var UpdateNotificationInfoList =
                            UpdateNotificationBAL.Deserialize(iInstance.License);

                        foreach (var iModule in iInstance.Modules)
                        {
                            // Modules are matched by name only. Find takes the first matching
                            // entry, or null when none matches.
                            var updateNotificationInfo = UpdateNotificationInfoList.Find(x => x.ModuleName == iModule.Name);

                            if (updateNotificationInfo != null)
                            {
                                iModule.UpdateNotificationInfo = updateNotificationInfo;
                            }
                            else
                            {
                                // A module with no stored entry for its licence gets a placeholder
                                // set to UPDATED. It is marked InMemory so that Save does not
                                // persist it.
                                iModule.UpdateNotificationInfo = new UpdateNotificationInfo()
                                {
                                    License = iInstance.License,
                                    ModuleName = iModule.Name,
                                    NotificationStatus = NotificationStatus.UPDATED,
                                    InMemory = true,
                                    Message = "Módulo actualizado"
                                };
                            }
                        }
                    }                   
                }                

                // The master level shows each Instance. Its Modules property feeds the detail
                // level named "Modules", which uses the module view.
                InstallationBindingSource.DataSource = installations;

                NotificationStatusRepositoryItemImageComboBox.AddEnum<NotificationStatus>();
                // AddEnum adds one item per NotificationStatus value in declaration order.
                // Removing index 0 means this editor offers every value except the first declared
                // one.
                NotificationStatusRepositoryItemImageComboBox.Items.RemoveAt(0);


                // This second combo keeps every enum value. CustomRowCellEdit uses it for UPDATED
                // rows.
                NotificationStatusUpdateRepositoryItemImageComboBox.AddEnum<NotificationStatus>();
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Load: {ex.Message}", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Saves instances first, then notifications. Each licence's notification list is written
        /// with a separate call.
        /// </summary>
        private void SaveToolBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            try
            {
                // Moving focus off the grid lets an open cell editor post its value before the
                // list is written.
                ribbonControl1.Focus();

                // If this throws, no notification entries are saved either.
                instances.Save(installations);

                // For example, instances A and B with licence L1 and C with L2 produce two Save
                // calls: one with A's and B's entries under L1, one with C's under L2.
                var installationsByLicense = installations.GroupBy(x => x.License);

                foreach (var iLicense in installationsByLicense)
                {
                    var UpdateNotificationInfoList = new List<UpdateNotificationInfo>();

                    foreach (var instance in iLicense)
                    {
                        foreach (var iModule in instance.Modules)
                        {
                            // Placeholder entries made in Load and modules with no entry are left
                            // out of what is written.
                            if (iModule.UpdateNotificationInfo != null && !iModule.UpdateNotificationInfo.InMemory)
                            {
                                UpdateNotificationInfoList.Add(iModule.UpdateNotificationInfo);
                            }
                        }
                    }

                    // When every module of a licence has a placeholder, no Save call is made, so
                    // that licence's stored entries are not rewritten.
                    if (UpdateNotificationInfoList.Any())
                    {
                        UpdateNotificationBAL.Save(UpdateNotificationInfoList, iLicense.Key);
                    }
                }

                MessageBox.Show("Información guardada correctamente", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Save: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Passing null opens the dialog for a new instance. The dialog's Installation is appended
        /// only when it closes with OK.
        /// </summary>
        private void AddInstallationToolBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            try
            {
                var formInstallation = new FormInstallation(null);

                if (formInstallation.ShowDialog() == DialogResult.OK)
                {
                    installations.Add(formInstallation.Installation);
                    // A plain List<T> raises no change events, so the grid re-reads the list only
                    // after this reset.
                    InstallationBindingSource.ResetBindings(false);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show($"AddInstallation: {ex.Message}", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// The focused Instance object itself is handed to the dialog. The grid is refreshed only
        /// on OK.
        /// </summary>
        private void EditInstallationToolBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            try
            {
                // When the focus is not on an Instance row, the handler does nothing.
                if (InstallationsGridView.GetFocusedRow() is Instance installation)
                {
                    var formInstallation = new FormInstallation(installation);

                    if (formInstallation.ShowDialog() == DialogResult.OK)
                    {
                        InstallationBindingSource.ResetBindings(false);
                        MessageBox.Show("Registro actualizado", "Información", MessageBoxButtons.OK,
                            MessageBoxIcon.Information);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show($"EditInstallation: {ex.Message}", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
        }

        private void DeleteInstallationToolBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            try
            {
                // Returns silently when no Instance row is focused.
                if(!(InstallationsGridView.GetFocusedRow() is Instance installation))
                {
                    return;
                }

                if(MessageBox.Show($"¿Desea eliminar el registro {installation.NameInstallation}?", "Información", MessageBoxButtons.YesNo,
                    MessageBoxIcon.Information) != DialogResult.Yes)
                {
                    return;
                }

                // This only changes the in-memory list. The stored data keeps the instance until
                // Save runs.
                installations.Remove(installation);
                InstallationBindingSource.ResetBindings(false);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"DeleteInstallation: {ex.Message}", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Acts as a toggle. If the service is not installed, it offers to install it. If it is
        /// installed, it offers to uninstall it. If the user declines installing, the second check
        /// still finds the service absent and nothing more happens.
        /// </summary>
        private void InstallUnistallToolBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            try
            {
                if (!ServiceManager.IsServiceInstalled())
                {
                    if (MessageBox.Show("¿Desea Instalar el Servicio?", "Información", MessageBoxButtons.YesNo,
                            MessageBoxIcon.Information).Equals(DialogResult.Yes))
                    {
                        // Install and start run in sequence. An exception from either one skips
                        // the wait and shows a warning.
                        ServiceManager.InstallService();
                        ServiceManager.StartService();

                        // This blocks the UI thread, polling every 100 ms until the service
                        // reports running, for 30 seconds at most.
                        var timeout = DateTime.Now.AddSeconds(30);
                        while (!ServiceManager.IsServiceRunning())
                        {
                            if (DateTime.Now > timeout)
                                throw new Exception("El servicio no se ha iniciado.\nFavor de reintentar.");
                            System.Threading.Thread.Sleep(100);
                        }

                        MessageBox.Show("Servicio iniciado.", "Información", MessageBoxButtons.OK,
                            MessageBoxIcon.Information);
                        // Without this return, the second check would now find the service
                        // installed and ask straight away to uninstall it.
                        return;
                    }
                }

                // Checked again instead of using an else, so it reflects the service's state after
                // the install branch.
                if (ServiceManager.IsServiceInstalled())
                {
                    if (MessageBox.Show("¿Desea Desinstalar el Servicio?", "Información", MessageBoxButtons.YesNo,
                            MessageBoxIcon.Information).Equals(DialogResult.Yes))
                    {
                        ServiceManager.UninstallService();
                        MessageBox.Show("Servicio Desinstalado.", "Información", MessageBoxButtons.OK,
                            MessageBoxIcon.Information);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Install-Unistall: {ex.Message}", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Starts the service and waits for it to report running. The timeout is checked before
        /// each sleep, so the wait is about 300 polls of 100 ms before the error is raised.
        /// </summary>
        private void StartServiceToolBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            try
            {
                ServiceManager.StartService();

                // This blocks the UI thread until the service reports running, for 30 seconds at most.
                var timeout = DateTime.Now.AddSeconds(30);
                while (!ServiceManager.IsServiceRunning())
                {
                    if (DateTime.Now > timeout)
                        throw new Exception("El servicio no se ha iniciado.\nFavor de reintentar.");
                    System.Threading.Thread.Sleep(100);
                }

                MessageBox.Show("Servicio iniciado.", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Start Service: {ex.Message}", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Stops the service and waits until it stops reporting running. A timeout after 30 seconds
        /// is shown as a warning, just like a failed stop call.
        /// </summary>
        private void StopServiceToolBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            try
            {
                ServiceManager.StopService();

                // This blocks the UI thread until the service no longer reports running, for 30
                // seconds at most.
                var timeout = DateTime.Now.AddSeconds(30);
                while (ServiceManager.IsServiceRunning())
                {
                    if (DateTime.Now > timeout)
                        throw new Exception("El servicio no se ha detenido.\nFavor de reintentar.");
                    System.Threading.Thread.Sleep(100);
                }

                MessageBox.Show("Servicio Detenido.", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Stop Service: {ex.Message}", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Picks the editor per cell of the module view. Only the status column is changed; other
        /// columns keep the editor set in the designer.
        /// </summary>
        private void ModulesGridView_CustomRowCellEdit(object sender, CustomRowCellEditEventArgs e)
        {
            var iGridView = sender as GridView;
            if (e.Column.FieldName == "UpdateNotificationInfo.NotificationStatus")
            {
                // Reads through the nested path, so the value is the status stored on the module's
                // UpdateNotificationInfo.
                var value = iGridView.GetRowCellValue(e.RowHandle, "UpdateNotificationInfo.NotificationStatus");

                // With no status value, the column's current editor is kept and marked read-only.
                if (value == null)
                {
                    e.RepositoryItem.ReadOnly = true;
                    return;
                }


                // UPDATED rows use the combo that keeps every enum value, set read-only, so the
                // status is shown but cannot be changed.
                if ((NotificationStatus)value == NotificationStatus.UPDATED)
                {
                    e.RepositoryItem = NotificationStatusUpdateRepositoryItemImageComboBox;
                    e.RepositoryItem.ReadOnly = true;
                    return;
                }

                // Any status other than UPDATED gets the editor that lacks the first enum value,
                // so that value cannot be chosen in these rows.
                e.RepositoryItem = NotificationStatusRepositoryItemImageComboBox;
            }
        }
    }
}
