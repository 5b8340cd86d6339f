/*
 * Provides the drop-down body for ColumnSelector: a checked list of column names beside up and
 * down buttons that move the selected entry one place. The buttons start disabled, and the list's
 * selection handler turns each one on only where its move stays in range. Each move keeps the
 * entry's check mark and keeps it selected.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Evvono.ComponentModel.Design {
    /// <summary>
    /// UserControl for selecting Database columns
    /// </summary>
    public class ColumnSelectorForm : System.Windows.Forms.UserControl
    {

        #region "Public Instance Declarations"

        /// <summary>
        /// Constructor
        /// </summary>
        public ColumnSelectorForm()
        {
            InitializeComponent();

            // Set after InitializeComponent, because that is where the buttons are created.
            BtnReorderDown.Image = Drawing.InlineBitmaps.InlineBitmap(Evvono.Drawing.InlineBitmaps.Bitmaps.DownArrow);
            BtnReorderUp.Image = Drawing.InlineBitmaps.InlineBitmap(Evvono.Drawing.InlineBitmaps.Bitmaps.UpArrow);
        }
        #endregion

        #region "Protected Instance Declarations"

        /// <summary>
        /// Dispose the object
        /// </summary>
        /// <param name="disposing">Indicates if called by user code or garbage collector</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (!(components == null))
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region "Windows Form Designer generated code"

        private void InitializeComponent()
        {
            this.BtnReorderDown = new System.Windows.Forms.Button();
            this.BtnReorderUp = new System.Windows.Forms.Button();
            this.ColumnList = new System.Windows.Forms.CheckedListBox();
            this.SuspendLayout();
            //
            //BtnReorderDown
            //
            this.BtnReorderDown.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
            this.BtnReorderDown.Enabled = false;
            this.BtnReorderDown.Font = new System.Drawing.Font("Arial", 9.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.BtnReorderDown.Location = new System.Drawing.Point(180, 36);
            this.BtnReorderDown.Name = "BtnReorderDown";
            this.BtnReorderDown.Size = new System.Drawing.Size(23, 27);
            this.BtnReorderDown.TabIndex = 10;
            this.BtnReorderDown.Click += new System.EventHandler(this.BtnReorderDown_Click);
            //
            //BtnReorderUp
            //
            this.BtnReorderUp.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
            this.BtnReorderUp.Enabled = false;
            this.BtnReorderUp.Font = new System.Drawing.Font("Arial", 9.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.BtnReorderUp.Location = new System.Drawing.Point(180, 4);
            this.BtnReorderUp.Name = "BtnReorderUp";
            this.BtnReorderUp.Size = new System.Drawing.Size(23, 26);
            this.BtnReorderUp.TabIndex = 9;
            this.BtnReorderUp.Click += new System.EventHandler(this.BtnReorderUp_Click);
            //
            //ColumnList
            //
            this.ColumnList.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right));
            this.ColumnList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.ColumnList.CheckOnClick = true;
            this.ColumnList.IntegralHeight = false;
            this.ColumnList.Location = new System.Drawing.Point(0, 0);
            this.ColumnList.Name = "ColumnList";
            this.ColumnList.Size = new System.Drawing.Size(176, 144);
            this.ColumnList.TabIndex = 8;
            this.ColumnList.SelectedIndexChanged += new System.EventHandler(this.ColumnList_SelectedIndexChanged);
            //
            //ColumnSelectorForm
            //
            this.Controls.Add(this.BtnReorderDown);
            this.Controls.Add(this.BtnReorderUp);
            this.Controls.Add(this.ColumnList);
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Name = "ColumnSelectorForm";
            this.Size = new System.Drawing.Size(208, 144);
            this.ResumeLayout(false);

        }
        /// <summary>
        /// Internal so ColumnSelector can fill ColumnList and read its checked items.
        /// </summary>
        internal System.Windows.Forms.Button BtnReorderDown;
        internal System.Windows.Forms.Button BtnReorderUp;
        internal System.Windows.Forms.CheckedListBox ColumnList;
        private System.ComponentModel.Container components;

        #endregion

        #region "Private Instance Declarations"

        private void MoveItem(int dir)
        {
            int index = ColumnList.SelectedIndex;
            object item = ColumnList.SelectedItem;
            // Read before removal, since removing the item drops its check state.
            bool wasChecked = ColumnList.GetItemChecked(index);
            ColumnList.Items.Remove(item);
            index = dir + index;
            ColumnList.Items.Insert(index, item);
            ColumnList.SetItemChecked(index, wasChecked);
            // Reselecting the item raises SelectedIndexChanged, which refreshes the buttons.
            // Example: items A, B, C with B selected and Up clicked: B is removed, reinserted at 0
            // giving B, A, C, and Up turns off.
            ColumnList.SelectedIndex = index;
        }
        private void ColumnList_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Down is disabled on the last item and Up on the first, and both without a selection,
            // so MoveItem never goes out of range.
            BtnReorderDown.Enabled = (ColumnList.SelectedIndex >= 0 && ColumnList.SelectedIndex < ColumnList.Items.Count - 1);
            BtnReorderUp.Enabled = (ColumnList.SelectedIndex > 0);
        }

        private void BtnReorderUp_Click(object sender, System.EventArgs e)
        {
            MoveItem(-1);
        }

        private void BtnReorderDown_Click(object sender, System.EventArgs e)
        {
            MoveItem(1);
        }

        #endregion
    }
}
