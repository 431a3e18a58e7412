/*
 * Base user control for content panels. It offers empty virtual hooks for ribbon setup, actions,
 * clearing and updating data, and language changes. It also keeps a nestable busy flag as a stack
 * of booleans.
 */
using System.Collections.Generic;
using DevExpress.XtraBars.Ribbon;
using System.Windows.Forms;

namespace ZaldaTix.WinForms
{
    public class IContentControl : UserControl
    {
        private readonly Stack<bool> _ready;

        public IContentControl()
        {
            _ready = new Stack<bool>(new[] { true });
        }

        /// <summary>
        /// Setting false pushes and setting true pops, so after false, false, true the property
        /// still reads false. Each true must match an earlier false, because popping the initial
        /// true leaves Peek nothing to read.
        /// </summary>
        protected bool Ready
        {
            get { return _ready.Peek(); }
            set
            {
                if (value)
                {
                    _ready.Pop();
                }
                else
                {
                    _ready.Push(false);
                }
            }
        }

        protected bool Initialized { get; set; }

        public virtual void Initialize(RibbonControl aoRibbon)
        {
        }

        public virtual void PerformAction(eAction aiAction)
        {
        }

        public virtual void Hide()
        {
            Visible = false;
        }

        public virtual void Show()
        {
            Visible = true;
        }

        public virtual void Show(RibbonControl aoRibbon)
        {
        }

        public virtual void ClearData()
        {
        }

        public virtual void UpdateData()
        {
        }

        public virtual void UpdateLanguage()
        {
        }
    }
}
