/*
 * Builds and shows a modal form that asks for a user name and a GEC key. Both typed values are
 * written back through the ref arguments only when the dialog ends with OK; on any other result
 * the caller's strings keep the values they had before the call.
 */
using System.Security;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public static class GECKeyPrompt
    {
        public static DialogResult ShowDialog(
            ref string customer,
            ref string key
            )
        {
          
            Form prompt = new Form();

           
            prompt.Width = 290;
            prompt.Height = 180;
            
            prompt.Text = "Enter GEC key";

            Label l1 = new Label() { Left = 15, Top = 15, Width = 240, Height = 20, Text = "User:" };
            TextBox tbCustomer = new TextBox() { Left = 15, Top = 35, Width = 240, TabIndex = 0, TabStop = true };
            Label l2 = new Label() { Left = 15, Top = 60, Width = 88, Height = 20, Text = "GEC Key:" };
            // The key is masked with '*' and limited to 9 characters by the text box itself, so
            // the returned key is never longer than that; both text boxes share TabIndex 0.
            TextBox tbKey = new TextBox() { Left = 15, Top = 80, Width = 240, TabIndex = 0, TabStop = true, PasswordChar = '*', MaxLength = 9 };
            // Because the button carries DialogResult.OK, clicking it ends ShowDialog with OK;
            // AcceptButton below lets the Enter key do the same.
            Button confirmation = new Button() { Left = 140, Top = 110, Width = 115, Text = "OK", TabIndex = 1, TabStop = true, DialogResult = DialogResult.OK };
            confirmation.Click += (sender, e) => { prompt.Close(); };

            prompt.Controls.Add(l1);
            prompt.Controls.Add(tbCustomer);
            prompt.Controls.Add(l2);
            prompt.Controls.Add(tbKey);
            prompt.Controls.Add(confirmation);
            prompt.AcceptButton = confirmation;
            prompt.StartPosition = FormStartPosition.CenterScreen;

            // Blocks until the form closes; closing it with the title-bar button gives Cancel, so
            // customer and key stay unchanged.
            DialogResult r = prompt.ShowDialog();
            if (r == DialogResult.OK)
            {
                customer = tbCustomer.Text;
                key = tbKey.Text;
            }

            return r; 
        }

    }
}
