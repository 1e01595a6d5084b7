/*
 * Wraps a docked WinForms ListBox of Rgba items and exposes adding, removing, clearing, counting
 * and selection through the user control. The constructor runs InitializeComponent, which creates
 * the list and hooks its owner-draw events, so every other member relies on that having happened
 * first.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using Mapping.GoogleMap.GoogleData;

namespace Mapping.GoogleMap.GoogleData.GUI
{
    public partial class RgbaListBox : UserControl
    {
        private const int ItemSpacing = 2;
        private System.Windows.Forms.ListBox listBox;
        private System.ComponentModel.IContainer components = null;

        public RgbaListBox()
        {
            InitializeComponent();
        }

        public int SelectedIndex { 
            get {
                return listBox.SelectedIndex;
            }
            // Out-of-range values, including -1, are ignored, so this setter cannot clear the
            // selection; with 3 items, setting 3 leaves the selection unchanged.
            set {
                if (value >= 0 && value < listBox.Items.Count)
                {
                    listBox.SelectedIndex = value;
                }
            }
        }

        public void AddItem(Rgba rgba)
        {
            listBox.Items.Add(rgba);
        }

        public void RemoveItem(int index)
        {
            listBox.Items.RemoveAt(index);
        }

        public void RemoveAllItems()
        {
            listBox.Items.Clear();
        }

        public int GetItemCount()
        {
            return listBox.Items.Count;
        }


        protected override void Dispose(bool disposing)
        {
            // Only the container is released here; the list is a child in Controls and is disposed
            // by base.Dispose.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.listBox = new System.Windows.Forms.ListBox();
            this.SuspendLayout();
            // 
            // listBox
            // 
            this.listBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.listBox.FormattingEnabled = true;
            this.listBox.DrawItem += new System.Windows.Forms.DrawItemEventHandler(listBox_DrawItem);
            this.listBox.Location = new System.Drawing.Point(0, 0);
            this.listBox.Margin = new System.Windows.Forms.Padding(4);
            this.listBox.Name = "cwa";
            this.listBox.Size = new System.Drawing.Size(166, 167);
            this.listBox.TabIndex = 1;
            this.listBox.MeasureItem += new System.Windows.Forms.MeasureItemEventHandler(listBox_MeasureItem);
            // 
            // RgbaListBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(4F, 5F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.listBox);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "RgbaListBox";
            this.Size = new System.Drawing.Size(166, 167);
            this.ResumeLayout(false);
        }
    }
}
