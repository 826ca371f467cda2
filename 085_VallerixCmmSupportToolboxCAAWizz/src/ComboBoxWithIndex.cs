using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard {
    class ComboBoxWithIndex : ComboBox {
        public int ID;
        /// <summary>
        /// Only constructor, so every list must be given the ID of the item it belongs to.
        /// </summary>
        public ComboBoxWithIndex(int eid) {
            ID = eid;
        }
        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent() {
            this.SuspendLayout();
            // 
            // ComboBoxWithIndex
            // 
            this.ResumeLayout(false);

        }

        #endregion
    }
}
