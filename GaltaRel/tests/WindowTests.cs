/*
 * Drives FormMain over files written fresh for each test. The constructor deletes the Updater
 * folder, saves two installations and one notice file per licence, then shows the window. Tests
 * reach the two grids through the window's only SplitContainer and read private FormMain fields by
 * reflection. They press ribbon buttons by caption; Click answers any FormInstallation that opens
 * through a timer, because a modal dialog blocks the click until the dialog closes.
 */
using CalmeNia.Business.Persistence;
using CalmeNia.Business.Service;
using CalmeNia.Entities;
using CalmeNia.Entities.Notification;
using CalmeNia.Enums;
using GaltaRel.Forms.Installations;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GaltaRel.Tests
{
    /// <summary>
    /// The window under Xvfb, over the Updater folder's files. Handlers that end in a MessageBox
    /// are tested through what they call.
    /// </summary>
    public sealed class WindowTests : IDisposable
    {
        /// <summary>
        /// The same folder the Persistence stores use; the tests read Installations.xml from it
        /// directly.
        /// </summary>
        private static readonly string Folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Minetra", "Updater");

        private readonly FormMain form;

        public WindowTests()
        {
            // xUnit makes a new instance for each test, so each test starts from just the files
            // below.
            if (Directory.Exists(Folder))
                Directory.Delete(Folder, true);

            // LIC-2 is saved before LIC-1, so the opening test shows the grid ordering rows by
            // licence, not by file order.
            new Instances().Save(new List<Instance>
            {
                new Instance { License = "LIC-2", NameInstallation = "Sucursal", FolderPathInstallation = "/opt/sucursal",
                    Modules = { new Module { Name = "Nomina", Version = "1.0.0", FilesPath = "/opt/sucursal/nomina" }, new Module { Name = "Bancos", Version = "2.0.0" } } },
                new Instance { License = "LIC-1", NameInstallation = "Matriz", FolderPathInstallation = "/opt/matriz", Modules = { new Module { Name = "Contabilidad", Version = "3.0.0" } } },
            });
            // Contabilidad has an approved notice and Nomina a pending one; Bancos has none
            // stored.
            new UpdateNotification().Save(new List<UpdateNotificationInfo> { new UpdateNotificationInfo { License = "LIC-1", ModuleName = "Contabilidad", NotificationStatus = NotificationStatus.APPROVED, Message = "Actualización disponible" } }, "LIC-1");
            new UpdateNotification().Save(new List<UpdateNotificationInfo> { new UpdateNotificationInfo { License = "LIC-2", ModuleName = "Nomina", NotificationStatus = NotificationStatus.PENDING, Message = "Actualización disponible" } }, "LIC-2");

            form = new FormMain();
            form.Show();
        }

        public void Dispose() => form.Dispose();

        /// <summary>
        /// Reads a private instance field of FormMain by name; renaming that field breaks these
        /// tests only at run time.
        /// </summary>
        private T Field<T>(string name) => (T)typeof(FormMain).GetField(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(form);

        /// <summary>
        /// Assumes the window holds exactly one SplitContainer, with installations in its upper
        /// panel and modules in the lower one; Single throws otherwise.
        /// </summary>
        private DataGridView Installations => All(form).OfType<SplitContainer>().Single().Panel1.Controls.OfType<DataGridView>().Single();

        private DataGridView Modules => All(form).OfType<SplitContainer>().Single().Panel2.Controls.OfType<DataGridView>().Single();

        private static IEnumerable<Control> All(Control control) => control.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        /// <summary>
        /// Each row's cell values joined with "|"; a null value leaves nothing between the bars, as
        /// in "Contabilidad|3.0.0||…".
        /// </summary>
        private static string[] Rows(DataGridView grid) => grid.Rows.Cast<DataGridViewRow>().Select(row => string.Join("|", row.Cells.Cast<DataGridViewCell>().Select(x => x.Value))).ToArray();

        /// <summary>
        /// Moving the current cell changes the focused installation, and the modules grid follows
        /// it.
        /// </summary>
        private void Focus(int row) => Installations.CurrentCell = Installations.Rows[row].Cells[0];

        /// <summary>
        /// Clicks a ribbon button; a FormInstallation that it opens is handed to answer.
        /// </summary>
        private bool Click(string caption, Action<FormInstallation> answer)
        {
            // PerformClick runs the handler synchronously, and a ShowDialog inside it pumps
            // messages. The timer therefore ticks there, finds the dialog and answers it. The
            // answer must close the dialog, or the click never returns. If no FormInstallation
            // opens, no tick answers and opened stays false.
            bool opened = false;
            var timer = new Timer { Interval = 50 };
            timer.Tick += (sender, e) =>
            {
                var dialog = Application.OpenForms.OfType<FormInstallation>().FirstOrDefault();
                if (dialog == null)
                    return;
                // Stopped first, so one dialog is answered only once.
                timer.Stop();
                opened = true;
                answer(dialog);
            };
            timer.Start();
            // Finds the button whose text is the ribbon item's caption; Single throws if none or
            // several match.
            All(form).OfType<Button>().Single(x => x.Text == caption).PerformClick();
            timer.Dispose();
            return opened;
        }

        private static void Fill(FormInstallation dialog, string license, string name, string folder)
        {
            // Find searches all children, because the boxes sit inside the dialog's layout panel.
            dialog.Controls.Find("LicenseTextBox", true)[0].Text = license;
            dialog.Controls.Find("NameInstallationTextBox", true)[0].Text = name;
            dialog.Controls.Find("FolderPathInstallationTextBox", true)[0].Text = folder;
            ((Button)dialog.Controls.Find("OkButton", true)[0]).PerformClick();
        }

        [Fact]
        public void Opening_ListsTheInstallationsByLicenceWithTheirModulesAndNotices()
        {
            // The columns are name, folder and licence.
            Assert.Equal(new[] { "Matriz|/opt/matriz|LIC-1", "Sucursal|/opt/sucursal|LIC-2" }, Rows(Installations));
            // The installation focused at opening shows its modules' actions and choices at once.
            Assert.Equal(new[] { "Contabilidad|3.0.0||Actualización disponible|Actualizar" }, Rows(Modules));
            Assert.Equal(new[] { "Pendiente", "Actualizar", "Descartar" }, ((DataGridViewComboBoxCell)Modules.Rows[0].Cells[4]).Items.Cast<string>());

            Focus(1);
            // Bancos has no stored notice yet shows one, marked InMemory. Its action cell is
            // read-only, while the pending one stays editable.
            Assert.Equal(new[] { "Nomina|1.0.0|/opt/sucursal/nomina|Actualización disponible|Pendiente", "Bancos|2.0.0||Módulo actualizado|Actualizado" }, Rows(Modules));
            Assert.False(Modules.Rows[0].Cells[4].ReadOnly);
            Assert.True(Modules.Rows[1].Cells[4].ReadOnly);
            // The ribbon button carries the item's 32-pixel large image.
            Assert.Equal(32, All(form).OfType<Button>().Single(x => x.Text == "Agregar").Image.Width);
        }

        [Fact]
        public void Agregar_AddsTheInstallationOfTheDialog()
        {
            Assert.True(Click("Agregar", dialog => Fill(dialog, "LIC-0", "Bodega", "/opt/bodega")));

            Assert.Equal("Bodega|/opt/bodega|LIC-0", Rows(Installations)[0]);
            // An installation made in the dialog starts without modules.
            Assert.Empty(Field<List<Instance>>("installations").Single(x => x.License == "LIC-0").Modules);
        }

        [Fact]
        public void Editar_OpensTheFocusedInstallationWhoseDialogWritesIt()
        {
            Focus(1);
            Instance edited = null;
            // The dialog is closed without OK, so it must already hold the focused Sucursal row.
            Assert.True(Click("Editar", dialog =>
            {
                edited = dialog.Installation;
                dialog.Close();
            }));
            Assert.Equal("Sucursal", edited.NameInstallation);

            // A second, modeless dialog on the same object shows that OK writes into the instance
            // it was given, not into a copy.
            var again = new FormInstallation(edited);
            again.Show();
            Fill(again, "LIC-2", "Sucursal Norte", "/opt/norte");
            Assert.Equal(DialogResult.OK, again.DialogResult);
            Assert.Equal("Sucursal Norte|/opt/norte", edited.NameInstallation + "|" + edited.FolderPathInstallation);
        }

        [Fact]
        public void EditarAndEliminar_DoNothingWithNoFocusedInstallation()
        {
            // Emptying the list behind the binding and resetting it leaves no focused
            // installation.
            Field<List<Instance>>("installations").Clear();
            Field<BindingSource>("InstallationBindingSource").ResetBindings(false);
            Assert.Empty(Rows(Installations));

            // False here means neither button opened a FormInstallation.
            Assert.False(Click("Editar", dialog => dialog.Close()));
            Assert.False(Click("Eliminar", dialog => dialog.Close()));
        }

        [Fact]
        public void Acciones_ChangesTheModulesNoticeAndGuardarStoresTheNoticesFromTheFiles()
        {
            Focus(1);
            var cell = (DataGridViewComboBoxCell)Modules.Rows[0].Cells[4];
            Assert.Equal(new[] { "Pendiente", "Actualizar", "Descartar" }, cell.Items.Cast<string>());
            // Choosing a description writes the matching enum value into the module's notice
            // through the grid's value-changed handler, so Actualizar becomes APPROVED.
            cell.Value = "Actualizar";

            var modules = Field<List<Instance>>("installations").Single(x => x.License == "LIC-2").Modules;
            Assert.Equal(NotificationStatus.APPROVED, modules[0].UpdateNotificationInfo.NotificationStatus);
            Assert.True(modules[1].UpdateNotificationInfo.InMemory);

            // What Guardar calls: the installations and, per licence, the notices not InMemory.
            Field<Instances>("instances").Save(Field<List<Instance>>("installations"));
            Field<UpdateNotification>("UpdateNotificationBAL").Save(modules.Select(x => x.UpdateNotificationInfo).Where(x => !x.InMemory).ToList(), "LIC-2");
            // The installations file holds no notices; they live only in the per-licence files.
            Assert.DoesNotContain("UpdateNotificationInfo", File.ReadAllText(Path.Combine(Folder, "Installations.xml")));
            Assert.Equal(NotificationStatus.APPROVED, new UpdateNotification().Deserialize("LIC-2").Single().NotificationStatus);
        }

        [Fact]
        public void ServiceButtons_ReachTheServiceManagerWithTheServiceBesideTheWindow()
        {
            // The service's config is expected beside the test binaries.
            Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GaltaRelService.exe.config")));
            Assert.False(ServiceManager.IsServiceInstalled());

            // The service's exe is found beside the window, on a second try too; there is no cmd.exe to run sc.
            Assert.IsType<System.ComponentModel.Win32Exception>(Record.Exception(() => ServiceManager.InstallService()));
            Assert.IsType<System.ComponentModel.Win32Exception>(Record.Exception(() => ServiceManager.InstallService()));
            // With no service installed, start and stop fail with a message saying so.
            Assert.Contains("no está instalado", Record.Exception(() => ServiceManager.StartService()).Message);
            Assert.Contains("no está instalado", Record.Exception(() => ServiceManager.StopService()).Message);
        }
    }
}
