/*
 * Edits an Instance through three text boxes. The constructor copies the licence, name and folder
 * in, and only the OK button's click copies them back. Cancel, Esc or closing the window therefore
 * leave the instance as it was.
 */
using CalmeNia.Entities;
using System.Windows.Forms;

namespace GaltaRel.Forms.Installations
{
    /// <summary>
    /// Dialog of an installation's licence, name and folder. Given null it makes a new Instance;
    /// otherwise it works on the instance it was given. OK writes the fields and closes it.
    /// </summary>
    public class FormInstallation : Form
    {
        private readonly TextBox LicenseTextBox = new TextBox { Name = "LicenseTextBox", Width = 300 };
        private readonly TextBox NameInstallationTextBox = new TextBox { Name = "NameInstallationTextBox", Width = 300 };
        private readonly TextBox FolderPathInstallationTextBox = new TextBox { Name = "FolderPathInstallationTextBox", Width = 300 };

        public Instance Installation { get; }

        public FormInstallation(Instance installation)
        {
            // Given null, the caller gets the created Instance back through Installation.
            Installation = installation ?? new Instance();
            LicenseTextBox.Text = Installation.License;
            NameInstallationTextBox.Text = Installation.NameInstallation;
            FolderPathInstallationTextBox.Text = Installation.FolderPathInstallation;

            // A button's DialogResult is handed to the form on click, which closes the form when
            // it was opened with ShowDialog.
            var OkButton = new Button { Name = "OkButton", Text = "Aceptar", DialogResult = DialogResult.OK };
            var CancelButton = new Button { Name = "CancelButton", Text = "Cancelar", DialogResult = DialogResult.Cancel };
            OkButton.Click += (sender, e) =>
            {
                Installation.License = LicenseTextBox.Text;
                Installation.NameInstallation = NameInstallationTextBox.Text;
                Installation.FolderPathInstallation = FolderPathInstallationTextBox.Text;
            };

            // Two columns fill row by row, so each label sits beside its box and the two buttons
            // share the last row.
            var layout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true, Padding = new Padding(10) };
            layout.Controls.AddRange(new Control[]
            {
                new Label { Text = "Licencia", AutoSize = true }, LicenseTextBox,
                new Label { Text = "Instancia", AutoSize = true }, NameInstallationTextBox,
                new Label { Text = "Directorio", AutoSize = true }, FolderPathInstallationTextBox,
                OkButton, CancelButton
            });

            Text = "Instalación";
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            // Enter clicks OK and Esc cancels.
            AcceptButton = OkButton;
            // The this. prefix is needed because the local CancelButton hides the form's property
            // of that name.
            this.CancelButton = CancelButton;
            Controls.Add(layout);
        }
    }
}
