/*
 * A base form that paints a background image through ndDraw.DrawSplit plus its Text at the top
 * left, runs InitControls then SetInterface before Load handlers, and moves itself while the left
 * button is dragged inside it. Changing the background, the split or Text invalidates the form, so
 * the next paint uses the new value.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PriviZo.Windows.Forms
{
    /// <summary>
    /// 套件的无边框对话框基类：背景图按ndSplit拉伸，标题取自Text，按住拖动窗体
    /// </summary>
    public class ndGuiBaseForm : Form
    {
        private Image background;
        private string split;
        /// <summary>
        /// Client position of the last mouse press; OnMouseMove offsets the form by the cursor's
        /// distance from this point.
        /// </summary>
        private Point dragStart;

        /// <summary>
        /// 资源对象
        /// </summary>
        public ResourceInterface ndResource { get; set; }

        /// <summary>
        /// 背景图片
        /// </summary>
        public Image ndGuiBackground
        {
            get { return background; }
            set
            {
                background = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 背景图片的切割位置（Width1,Height1,Width2,Height2）
        /// </summary>
        public string ndSplit
        {
            get { return split; }
            set
            {
                split = value;
                Invalidate();
            }
        }

        /// <summary>
        /// 初始化控件，窗体加载时调用
        /// </summary>
        protected virtual void InitControls()
        {
        }

        /// <summary>
        /// 设置资源文字，窗体加载时调用
        /// </summary>
        protected virtual void SetInterface()
        {
        }

        /// <summary>
        /// 功能是否可用
        /// </summary>
        public virtual bool IsUseable()
        {
            return true;
        }

        protected override void OnLoad(EventArgs e)
        {
            // Both hooks run before base.OnLoad raises Load, so Load handlers already see the
            // controls and texts in place.
            InitControls();
            SetInterface();
            base.OnLoad(e);
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);
            // Drawn after the base fills the back colour, so the image lies on top of it.
            PriviZo.Windows.Controls.ndDraw.DrawSplit(e.Graphics, background, split, ClientRectangle);
            // The title is drawn at a fixed client point (10,10) with the form's Font and
            // ForeColor.
            TextRenderer.DrawText(e.Graphics, Text, Font, new Point(10, 10), ForeColor);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            // The title is painted as part of the background, so a text change needs a repaint to
            // show.
            Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            dragStart = e.Location;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (e.Button == MouseButtons.Left)
            {
                // Pressed at (30,5) and now at (40,8), the form moves 10 right and 3 down, keeping
                // the grabbed point under the cursor.
                Location = new Point(Left + e.X - dragStart.X, Top + e.Y - dragStart.Y);
            }
        }
    }
}
