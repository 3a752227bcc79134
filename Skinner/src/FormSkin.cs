/*
 * Turns its parent form into a custom-skinned, borderless window. Docked panels and picture boxes
 * draw the title bar, borders and corners from resource images. When the control loads, it removes
 * the form's own border, fills the form and copies the form's icon and caption into the title bar.
 * Picture buttons minimize or close the form and swap to pressed images while held. Mouse handlers
 * on the title bar and caption label share a drag flag and grab point to move the form.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Skinner.My.Resources;

namespace Skinner
{
	public class FormSkin : UserControl
	{
        /// <summary>
        /// Setters without event wiring only store the control; the Synchronized attribute makes
        /// each setter lock the instance while it runs.
        /// </summary>
        internal virtual Panel Panel1
		{
			get
			{
				return _Panel1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_Panel1 = value;
			}
		}

        internal virtual Panel Panel3
		{
			get
			{
				return _Panel3;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_Panel3 = value;
			}
		}

        internal virtual Panel Panel4
		{
			get
			{
				return _Panel4;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_Panel4 = value;
			}
		}

        internal virtual Panel Panel2
		{
			get
			{
				return _Panel2;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_Panel2 = value;
			}
		}

        internal virtual Panel Panel5
		{
			get
			{
				return _Panel5;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// Unhooking from the old panel before hooking the new one keeps the drag and paint
				// handlers attached to exactly one instance, so reassigning Panel5 never fires a
				// handler twice.
				PaintEventHandler eventHandler = this.Panel5_Paint;
				MouseEventHandler eventHandler2 = this.Panel5_MouseUp;
				MouseEventHandler eventHandler3 = this.Panel5_MouseMove;
				MouseEventHandler eventHandler4 = this.Panel5_MouseDown;
				if (_Panel5 != null)
				{
					_Panel5.Paint -= eventHandler;
					_Panel5.MouseUp -= eventHandler2;
					_Panel5.MouseMove -= eventHandler3;
					_Panel5.MouseDown -= eventHandler4;
				}
				_Panel5 = value;
				if (_Panel5 != null)
				{
					_Panel5.Paint += eventHandler;
					_Panel5.MouseUp += eventHandler2;
					_Panel5.MouseMove += eventHandler3;
					_Panel5.MouseDown += eventHandler4;
				}
			}
		}

        internal virtual PictureBox PictureBox2
		{
			get
			{
				return _PictureBox2;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_PictureBox2 = value;
			}
		}

        internal virtual PictureBox PictureBox4
		{
			get
			{
				return _PictureBox4;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_PictureBox4 = value;
			}
		}

        internal virtual PictureBox PictureBox3
		{
			get
			{
				return _PictureBox3;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_PictureBox3 = value;
			}
		}

        internal virtual Panel Panel6
		{
			get
			{
				return _Panel6;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_Panel6 = value;
			}
		}

        internal virtual Panel Panel7
		{
			get
			{
				return _Panel7;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_Panel7 = value;
			}
		}

        internal virtual PictureBox PictureBox6
		{
			get
			{
				return _PictureBox6;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// Same swap pattern as Panel5: the minimize button's press-image and click
				// handlers move to whichever picture box is assigned.
				MouseEventHandler eventHandler = this.PictureBox6_MouseUp;
				EventHandler eventHandler2 = this.PictureBox6_Click;
				MouseEventHandler eventHandler3 = this.PictureBox6_MouseDown;
				if (_PictureBox6 != null)
				{
					_PictureBox6.MouseUp -= eventHandler;
					_PictureBox6.Click -= eventHandler2;
					_PictureBox6.MouseDown -= eventHandler3;
				}
				_PictureBox6 = value;
				if (_PictureBox6 != null)
				{
					_PictureBox6.MouseUp += eventHandler;
					_PictureBox6.Click += eventHandler2;
					_PictureBox6.MouseDown += eventHandler3;
				}
			}
		}

        internal virtual PictureBox PictureBox8
		{
			get
			{
				return _PictureBox8;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				MouseEventHandler eventHandler = this.PictureBox8_MouseDown;
				EventHandler eventHandler2 = this.PictureBox8_Click;
				MouseEventHandler eventHandler3 = this.PictureBox8_MouseUp;
				if (_PictureBox8 != null)
				{
					_PictureBox8.MouseDown -= eventHandler;
					_PictureBox8.Click -= eventHandler2;
					_PictureBox8.MouseUp -= eventHandler3;
				}
				_PictureBox8 = value;
				if (_PictureBox8 != null)
				{
					_PictureBox8.MouseDown += eventHandler;
					_PictureBox8.Click += eventHandler2;
					_PictureBox8.MouseUp += eventHandler3;
				}
			}
		}

        internal virtual Label Label1
		{
			get
			{
				return _Label1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// The caption label gets the same drag handlers as the title bar, so pressing on
				// the text still moves the form.
				MouseEventHandler eventHandler = this.Label1_MouseUp;
				MouseEventHandler eventHandler2 = this.Label1_MouseMove;
				MouseEventHandler eventHandler3 = this.Label1_MouseDown;
				if (_Label1 != null)
				{
					_Label1.MouseUp -= eventHandler;
					_Label1.MouseMove -= eventHandler2;
					_Label1.MouseDown -= eventHandler3;
				}
				_Label1 = value;
				if (_Label1 != null)
				{
					_Label1.MouseUp += eventHandler;
					_Label1.MouseMove += eventHandler2;
					_Label1.MouseDown += eventHandler3;
				}
			}
		}

        internal virtual PictureBox PictureBox7
		{
			get
			{
				return _PictureBox7;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_PictureBox7 = value;
			}
		}

        internal virtual PictureBox PictureBox1
		{
			get
			{
				return _PictureBox1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_PictureBox1 = value;
			}
		}

		/// <summary>
		/// Load and Paint are subscribed before InitializeComponent so they are already in place
		/// when the designer-built children exist.
		/// </summary>
		[DebuggerNonUserCode()]
		public FormSkin()
		{
			Load += FormSkin_Load;
			Paint += FormSkin_Paint;
			InitializeComponent();
		}

		/// <summary>
		/// Disposes the designer container only when called from Dispose(), not from a finalizer,
		/// then lets the base release the control's handle.
		/// </summary>
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private IContainer components;
        [AccessedThroughProperty("Panel1")]
        private Panel _Panel1;
        [AccessedThroughProperty("Panel3")]
        private Panel _Panel3;
        [AccessedThroughProperty("Panel4")]
        private Panel _Panel4;
        [AccessedThroughProperty("Panel2")]
        private Panel _Panel2;
        [AccessedThroughProperty("Panel5")]
        private Panel _Panel5;
        [AccessedThroughProperty("PictureBox2")]
        private PictureBox _PictureBox2;
        [AccessedThroughProperty("PictureBox4")]
        private PictureBox _PictureBox4;
        [AccessedThroughProperty("PictureBox3")]
        private PictureBox _PictureBox3;
        [AccessedThroughProperty("Panel6")]
        private Panel _Panel6;
        [AccessedThroughProperty("Panel7")]
        private Panel _Panel7;
        [AccessedThroughProperty("PictureBox6")]
        private PictureBox _PictureBox6;
        [AccessedThroughProperty("PictureBox8")]
        private PictureBox _PictureBox8;
        [AccessedThroughProperty("Label1")]
        private Label _Label1;
        [AccessedThroughProperty("PictureBox7")]
        private PictureBox _PictureBox7;
        [AccessedThroughProperty("PictureBox1")]
        private PictureBox _PictureBox1;
		/// <summary>
		/// Docking runs from the last-added control back to the first, so Panel1 takes the top,
		/// then Panel3 the bottom, Panel4 the right, Panel2 the left, and Panel6 fills what
		/// remains. At 779x408 that leaves Panel6 at 779-23-15 = 741 wide and 408-53-14 = 341 high,
		/// matching its set size.
		/// </summary>
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			Panel1 = new Panel();
			Panel5 = new Panel();
			PictureBox7 = new PictureBox();
			PictureBox1 = new PictureBox();
			Label1 = new Label();
			Panel7 = new Panel();
			PictureBox8 = new PictureBox();
			PictureBox6 = new PictureBox();
			PictureBox2 = new PictureBox();
			Panel6 = new Panel();
			Panel2 = new Panel();
			Panel4 = new Panel();
			Panel3 = new Panel();
			PictureBox4 = new PictureBox();
			PictureBox3 = new PictureBox();
			Panel1.SuspendLayout();
			Panel5.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)PictureBox7).BeginInit();
			((System.ComponentModel.ISupportInitialize)PictureBox1).BeginInit();
			Panel7.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)PictureBox8).BeginInit();
			((System.ComponentModel.ISupportInitialize)PictureBox6).BeginInit();
			((System.ComponentModel.ISupportInitialize)PictureBox2).BeginInit();
			Panel3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)PictureBox4).BeginInit();
			((System.ComponentModel.ISupportInitialize)PictureBox3).BeginInit();
			SuspendLayout();
			Panel1.Controls.Add(Panel5);
			Panel1.Controls.Add(PictureBox2);
			Panel1.Dock = DockStyle.Top;
			Panel1.Location = new Point(0, 0);
			Panel1.Name = "Panel1";
			Panel1.Size = new Size(779, 53);
			Panel1.TabIndex = 0;
			Panel5.BackgroundImage = Resources.ttlebar;
			Panel5.Controls.Add(PictureBox7);
			Panel5.Controls.Add(PictureBox1);
			Panel5.Controls.Add(Label1);
			Panel5.Controls.Add(Panel7);
			Panel5.Dock = DockStyle.Fill;
			Panel5.Location = new Point(0, 0);
			Panel5.Name = "Panel5";
			Panel5.Size = new Size(764, 53);
			Panel5.TabIndex = 2;
			PictureBox7.BackColor = Color.FromArgb(211, 222, 229);
			PictureBox7.Location = new Point(5, 5);
			PictureBox7.Name = "PictureBox7";
			PictureBox7.Size = new Size(33, 31);
			PictureBox7.TabIndex = 0;
			PictureBox7.TabStop = false;
			PictureBox1.Dock = DockStyle.Left;
			PictureBox1.Image = Resources.icon;
			PictureBox1.Location = new Point(0, 0);
			PictureBox1.Name = "PictureBox1";
			PictureBox1.Size = new Size(56, 53);
			PictureBox1.TabIndex = 1;
			PictureBox1.TabStop = false;
			Label1.AutoSize = true;
			Label1.BackColor = Color.Transparent;
			Label1.Font = new Font("Microsoft Sans Serif", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
			Label1.ForeColor = Color.White;
			Label1.Location = new Point(62, 11);
			Label1.Name = "Label1";
			Label1.Size = new Size(93, 15);
			Label1.TabIndex = 0;
			Label1.Text = "Form Skinner";
			Panel7.BackColor = Color.Transparent;
			Panel7.Controls.Add(PictureBox8);
			Panel7.Controls.Add(PictureBox6);
			Panel7.Dock = DockStyle.Right;
			Panel7.Location = new Point(689, 0);
			Panel7.Name = "Panel7";
			Panel7.Size = new Size(75, 53);
			Panel7.TabIndex = 0;
			PictureBox8.Image = Resources.closeup;
			PictureBox8.Location = new Point(53, 11);
			PictureBox8.Name = "PictureBox8";
			PictureBox8.Size = new Size(18, 18);
			PictureBox8.TabIndex = 3;
			PictureBox8.TabStop = false;
			PictureBox6.Image = Resources.minup;
			PictureBox6.Location = new Point(30, 11);
			PictureBox6.Name = "PictureBox6";
			PictureBox6.Size = new Size(18, 18);
			PictureBox6.TabIndex = 1;
			PictureBox6.TabStop = false;
			PictureBox2.Dock = DockStyle.Right;
			PictureBox2.Image = Resources.righttpcrnr;
			PictureBox2.Location = new Point(764, 0);
			PictureBox2.Name = "PictureBox2";
			PictureBox2.Size = new Size(15, 53);
			PictureBox2.TabIndex = 1;
			PictureBox2.TabStop = false;
			Panel6.BackColor = Color.FromArgb(211, 222, 229);
			Panel6.Dock = DockStyle.Fill;
			Panel6.Location = new Point(23, 53);
			Panel6.Name = "Panel6";
			Panel6.Size = new Size(741, 341);
			Panel6.TabIndex = 5;
			Panel2.BackColor = Color.Transparent;
			Panel2.BackgroundImage = Resources.leftbrdr;
			Panel2.Dock = DockStyle.Left;
			Panel2.Location = new Point(0, 53);
			Panel2.Name = "Panel2";
			Panel2.Size = new Size(23, 341);
			Panel2.TabIndex = 4;
			Panel4.BackgroundImage = Resources.rightbrdr;
			Panel4.Dock = DockStyle.Right;
			Panel4.Location = new Point(764, 53);
			Panel4.Name = "Panel4";
			Panel4.Size = new Size(15, 341);
			Panel4.TabIndex = 3;
			Panel3.BackgroundImage = Resources.downbrdr;
			Panel3.Controls.Add(PictureBox4);
			Panel3.Controls.Add(PictureBox3);
			Panel3.Dock = DockStyle.Bottom;
			Panel3.Location = new Point(0, 394);
			Panel3.Name = "Panel3";
			Panel3.Size = new Size(779, 14);
			Panel3.TabIndex = 2;
			PictureBox4.Dock = DockStyle.Right;
			PictureBox4.Image = Resources.rightdncrnr;
			PictureBox4.Location = new Point(764, 0);
			PictureBox4.Name = "PictureBox4";
			PictureBox4.Size = new Size(15, 14);
			PictureBox4.TabIndex = 1;
			PictureBox4.TabStop = false;
			PictureBox3.Dock = DockStyle.Left;
			PictureBox3.Image = Resources.leftdncrnr;
			PictureBox3.Location = new Point(0, 0);
			PictureBox3.Name = "PictureBox3";
			PictureBox3.Size = new Size(22, 14);
			PictureBox3.TabIndex = 0;
			PictureBox3.TabStop = false;
			AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			AutoScaleMode = AutoScaleMode.Font;
			BackColor = Color.FromArgb(121, 121, 121);
			Controls.Add(Panel6);
			Controls.Add(Panel2);
			Controls.Add(Panel4);
			Controls.Add(Panel3);
			Controls.Add(Panel1);
			ForeColor = Color.FromArgb(232, 171, 236);
			Name = "FormSkin";
			Size = new Size(779, 408);
			Panel1.ResumeLayout(false);
			Panel5.ResumeLayout(false);
			Panel5.PerformLayout();
			((System.ComponentModel.ISupportInitialize)PictureBox7).EndInit();
			((System.ComponentModel.ISupportInitialize)PictureBox1).EndInit();
			Panel7.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)PictureBox8).EndInit();
			((System.ComponentModel.ISupportInitialize)PictureBox6).EndInit();
			((System.ComponentModel.ISupportInitialize)PictureBox2).EndInit();
			Panel3.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)PictureBox4).EndInit();
			((System.ComponentModel.ISupportInitialize)PictureBox3).EndInit();
			ResumeLayout(false);
		}

        /// <summary>
        /// Shared drag state for Panel5 and Label1: 1 while a button is held, 0 otherwise;
        /// grabPoint is the press position in the pressed control's own coordinates.
        /// </summary>
        private int dragging;
        private Point grabPoint;

		/// <summary>
		/// Pressed and released images give the minimize button visual feedback; Click fires after
		/// MouseUp, so the released image is restored before the form minimizes.
		/// </summary>
		private void PictureBox6_MouseDown(object sender, MouseEventArgs e)
		{
			PictureBox6.Image = Resources.mindn;
		}

		private void PictureBox6_MouseUp(object sender, MouseEventArgs e)
		{
			PictureBox6.Image = Resources.minup;
		}

		private void PictureBox8_MouseDown(object sender, MouseEventArgs e)
		{
			PictureBox8.Image = Resources.closedn;
		}

		private void PictureBox8_MouseUp(object sender, MouseEventArgs e)
		{
			PictureBox8.Image = Resources.closeup;
		}

		/// <summary>
		/// Needs ParentForm and its Icon to be non-null, because both are dereferenced directly.
		/// The transparency key equals this control's BackColor (121,121,121), so pixels painted in
		/// exactly that color become see-through on the form.
		/// </summary>
		private void FormSkin_Load(object sender, EventArgs e)
		{
			this.ParentForm.FormBorderStyle = FormBorderStyle.None;
			this.Dock = DockStyle.Fill;
			this.ParentForm.TransparencyKey = Color.FromArgb(121, 121, 121);
			PictureBox7.Image = this.ParentForm.Icon.ToBitmap();
			Label1.Text = this.ParentForm.Text;
			Label1.ForeColor = Color.DarkOrange;
		}

		/// <summary>
		/// Runs on every repaint, keeping the skin behind any controls the form adds on top of it.
		/// </summary>
		private void FormSkin_Paint(object sender, PaintEventArgs e)
		{
			this.SendToBack();
		}

		private void PictureBox8_Click(object sender, EventArgs e)
		{
			this.ParentForm.Close();
		}

		private void PictureBox6_Click(object sender, EventArgs e)
		{
			this.ParentForm.WindowState = FormWindowState.Minimized;
		}

		/// <summary>
		/// Mouse capture sends the following moves to the same control, so grabPoint and later
		/// e.Location share one coordinate space.
		/// </summary>
		private void Panel5_MouseDown(object sender, MouseEventArgs e)
		{
			dragging = 1;
			grabPoint = e.Location;
		}

		/// <summary>
		/// The form moves by the cursor's offset from the grab point. For example, grabbing at
		/// (100,20) and moving to (105,22) shifts the form by (5,2). Because the panel moves with
		/// the form, the cursor lands back near (100,20), so each move applies only the new offset.
		/// </summary>
		private void Panel5_MouseMove(object sender, MouseEventArgs e)
		{
			if (dragging == 1)
			{
				ParentForm.Location += (Size)(e.Location - (Size)grabPoint);
			}
		}

		/// <summary>
		/// Clearing the flag stops MouseMove from shifting the form until the next press.
		/// </summary>
		private void Panel5_MouseUp(object sender, MouseEventArgs e)
		{
			dragging = 0;
		}

		private void Panel5_Paint(object sender, PaintEventArgs e)
		{
		}

		private void PictureBox5_Click(object sender, EventArgs e)
		{
            Microsoft.VisualBasic.Interaction.MsgBox("Программный телефон позволяет осуществлять\r\nтелефонные звонки через Интернет и отправку SMS.", Microsoft.VisualBasic.MsgBoxStyle.Information, "Справка");
		}

		/// <summary>
		/// Uses label-relative coordinates; this works because the later moves arrive at the label
		/// as well.
		/// </summary>
		private void Label1_MouseDown(object sender, MouseEventArgs e)
		{
			dragging = 1;
			grabPoint = e.Location;
		}

		private void Label1_MouseMove(object sender, MouseEventArgs e)
		{
			if (dragging == 1)
			{
				ParentForm.Location += (Size)(e.Location - (Size)grabPoint);
			}
		}

		private void Label1_MouseUp(object sender, MouseEventArgs e)
		{
			dragging = 0;
		}
	}
}
