using System;
using System.Drawing;
using System.Windows.Forms;

using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// Base of every step of the wizard: the header (background, title, description and logo),
	/// the Back, Next, Close and Finish buttons and the
	/// menu. Closing the wizard saves and ends the program.
	/// </summary>
	public class FrmBase : Form
	{
		/// <summary>
		/// The application every step works on; shared by all steps.
		/// </summary>
		protected static CodeAuditorApplication app = CodeAuditorApplication.App;

		protected PictureBox picBackGround;
		protected Label lblTitle;
		protected Label lblDescription;
		protected PictureBox picLogo;
		protected Button btnBack;
		protected Button btnNext;
		protected Button btnClose;
		protected Button btnFinish;

		public FrmBase()
		{
			picBackGround = new PictureBox();
			picBackGround.BackColor = SystemColors.Window;
			picBackGround.Location = new Point(0, 0);
			picBackGround.Size = new Size(552, 64);
			picBackGround.Name = "picBackGround";

			lblTitle = new Label();
			lblTitle.BackColor = SystemColors.Window;
			lblTitle.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
			lblTitle.Location = new Point(16, 8);
			lblTitle.Size = new Size(440, 16);
			lblTitle.Name = "lblTitle";

			lblDescription = new Label();
			lblDescription.BackColor = SystemColors.Window;
			lblDescription.Location = new Point(32, 28);
			lblDescription.Size = new Size(424, 32);
			lblDescription.Name = "lblDescription";

			picLogo = new PictureBox();
			picLogo.BackColor = SystemColors.Window;
			picLogo.Location = new Point(472, 16);
			picLogo.Size = new Size(56, 24);
			picLogo.Name = "picLogo";

			// The header is the base's own; the labels and logo stand in front of the background.
			Controls.AddRange(new Control[] {lblTitle, lblDescription, picLogo, picBackGround});
			ClientSize = new Size(544, 424);
			btnBack = NewButton("btnBack", "< &Back", 200, new EventHandler(btnBack_Click));
			btnNext = NewButton("btnNext", "&Next >", 280, new EventHandler(btnNext_Click));
			btnFinish = NewButton("btnFinish", "&Finish", 280, new EventHandler(btnFinish_Click));
			btnClose = NewButton("btnClose", "&Close", 368, new EventHandler(btnClose_Click));
			IsFinishEnabled = false;

			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			StartPosition = FormStartPosition.CenterScreen;

			MainMenu menu = new MainMenu();
			MenuItem wizard = menu.MenuItems.Add("&Wizard");
			wizard.MenuItems.Add("&Back", new EventHandler(btnBack_Click));
			wizard.MenuItems.Add("&Next", new EventHandler(btnNext_Click));
			wizard.MenuItems.Add("-");
			wizard.MenuItems.Add("E&xit", new EventHandler(btnClose_Click));
			MenuItem help = menu.MenuItems.Add("&Help");
			help.MenuItems.Add("&About", new EventHandler(mnuAbout_Click));
			Menu = menu;
		}

		protected override Control.ControlCollection CreateControlsInstance()
		{
			return new StepControlCollection(this);
		}

		/// <summary>
		/// Adding a control the step already holds sends it to the back, as the steps' designer
		/// code expects of the header it adds again.
		/// </summary>
		private class StepControlCollection : Control.ControlCollection
		{
			public StepControlCollection(Form owner) : base(owner)
			{
			}

			public override void Add(Control value)
			{
				if (Contains(value))
					value.SendToBack();
				else
					base.Add(value);
			}
		}

		private Button NewButton(string name, string text, int x, EventHandler click)
		{
			Button button = new Button();
			button.Name = name;
			button.Text = text;
			button.Location = new Point(x, 392);
			button.Size = new Size(75, 23);
			button.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			button.Click += click;
			Controls.Add(button);
			return button;
		}

		public CodeAuditorApplication UserApplication
		{
			get { return app; }
			set { app = value; }
		}

		public bool IsBackEnabled
		{
			get { return btnBack.Enabled; }
			set { btnBack.Enabled = value; }
		}

		public bool IsNextEnabled
		{
			get { return btnNext.Enabled; }
			set { btnNext.Enabled = value; }
		}

		public bool IsCloseEnabled
		{
			get { return btnClose.Enabled; }
			set { btnClose.Enabled = value; }
		}

		/// <summary>
		/// Finish takes the place of Next on the step that ends the wizard.
		/// </summary>
		public bool IsFinishEnabled
		{
			get { return btnFinish.Enabled; }
			set
			{
				btnFinish.Enabled = btnFinish.Visible = value;
				btnNext.Visible = !value;
			}
		}

		protected virtual void OnBack()
		{
		}

		protected virtual void OnNext()
		{
		}

		/// <summary>
		/// Saves and ends the program.
		/// </summary>
		protected virtual void OnCancel()
		{
			app.TrySave();
			Application.Exit();
		}

		/// <summary>
		/// Replaces the binding of a control's property.
		/// </summary>
		protected void ChangeBinding(ControlBindingsCollection bindings, string propertyName, object dataSource, string dataMember)
		{
			ChangeBinding(bindings, propertyName, dataSource, dataMember, null, null);
		}

		/// <summary>
		/// Replaces the binding of a control's property, with format and parse handlers where they
		/// are not null.
		/// </summary>
		protected void ChangeBinding(ControlBindingsCollection bindings, string propertyName, object dataSource, string dataMember, ConvertEventHandler format, ConvertEventHandler parse)
		{
			Binding old = bindings[propertyName];
			if (old != null)
			{
				bindings.Remove(old);
				// Mono leaves a removed binding hooked to the control: it would go on writing the
				// control's value into, and reading it from, its old list's current item.
				old.DataSourceUpdateMode = DataSourceUpdateMode.Never;
				old.ControlUpdateMode = ControlUpdateMode.Never;
			}

			Binding binding = new Binding(propertyName, dataSource, dataMember);
			if (format != null)
				binding.Format += format;
			if (parse != null)
				binding.Parse += parse;
			bindings.Add(binding);
		}

		/// <summary>
		/// Commits what the focused control holds into the properties it is bound to, and shows
		/// the new values in the other controls bound to them, as Validate does on Windows; Mono's
		/// Validate only says that it is not implemented.
		/// </summary>
		public new bool Validate()
		{
			Control control = ActiveControl;
			while (control is ContainerControl && ((ContainerControl) control).ActiveControl != null)
				control = ((ContainerControl) control).ActiveControl;
			if (control != null)
				foreach (Binding binding in control.DataBindings)
				{
					binding.WriteValue();
					ReadBindings(this, binding);
				}
			return true;
		}

		private static void ReadBindings(Control parent, Binding written)
		{
			foreach (Control control in parent.Controls)
			{
				foreach (Binding binding in control.DataBindings)
					if (binding != written && binding.BindingManagerBase == written.BindingManagerBase
						&& binding.BindingMemberInfo.Equals(written.BindingMemberInfo))
						binding.ReadValue();
				ReadBindings(control, written);
			}
		}

		private void btnBack_Click(object sender, EventArgs e)
		{
			if (btnBack.Enabled)
				OnBack();
		}

		private void btnNext_Click(object sender, EventArgs e)
		{
			if (btnNext.Enabled && btnNext.Visible)
				OnNext();
		}

		private void btnClose_Click(object sender, EventArgs e)
		{
			OnCancel();
		}

		private void btnFinish_Click(object sender, EventArgs e)
		{
			app.TrySave();
			Application.Exit();
		}

		private void mnuAbout_Click(object sender, EventArgs e)
		{
			app.About();
		}

		/// <summary>
		/// Closing a step's window ends the wizard like Close does.
		/// </summary>
		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			base.OnFormClosing(e);
			if (!e.Cancel && e.CloseReason == CloseReason.UserClosing)
				OnCancel();
		}
	}
}
