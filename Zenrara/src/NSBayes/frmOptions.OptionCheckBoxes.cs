/*
 * Copies the state of eight option check boxes into boolean fields of the options object reached
 * through c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5, then tells the
 * owner object in ccaee33a365485b14a84d8a513df032eb about the change. Every check box handler is
 * gated by the flag c5897f1a9f741c182978fdaf0cad4194e and hands any exception to
 * GEHandlerModule.GEHandler. The defaults button writes fixed numbers into four option fields,
 * shows them in text boxes and selects the random-walk option. All calls to the owner go through
 * small helpers that skip the call when no owner is set.
 */
namespace Zenrara.NSBayes
{
    using ClassLibrary1;

    public partial class frmOptions : global::System.Windows.Forms.Form
    {
        /// <summary>
        /// This handler follows the same pattern as the other seven: a Checked box stores true,
        /// while Unchecked and Indeterminate both store false, and then the owner is notified.
        /// </summary>
        private void OptionCheckBox1_CheckedChanged(global::System.Object sender, global::System.EventArgs e)
        {

            // While this flag is false the change is ignored, so the options object and the owner
            // keep their earlier state; all eight handlers share this check.
            if ((!c5897f1a9f741c182978fdaf0cad4194e))
            {
                return;
            }

            try
            {
                c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.cfae3224c1699e4a76b0142f0bcdfcd05 = cf84787bd873773015062e7add1b10c04.CheckState == global::System.Windows.Forms.CheckState.Checked;
                // Notification runs after the field is written, so the owner sees the new value
                // when it reacts.
                NotifyOptionsChanged();
            }
            catch (global::System.Exception ex)
            {
                // Any exception from the write or from the owner's method is passed to the shared
                // handler instead of escaping the CheckedChanged event.
                global::ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }


        private void OptionCheckBox2_CheckedChanged(global::System.Object sender, global::System.EventArgs e)
        {

            if ((!c5897f1a9f741c182978fdaf0cad4194e))
            {
                return;
            }
            try
            {
                c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.cef2c34ebdbe389e4766b588c7fe013e2 = ce88b02363ad1ff49ef93a4a3e201f945.CheckState == global::System.Windows.Forms.CheckState.Checked;

                NotifyOptionsChanged();
            }
            catch (global::System.Exception ex)
            {
                global::ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }


        private void OptionCheckBox3_CheckedChanged(global::System.Object sender, global::System.EventArgs e)
        {

            if ((!c5897f1a9f741c182978fdaf0cad4194e))
            {
                return;
            }
            try
            {

                // Reading the options object into a local has the same effect as the one-line form
                // used in the first two handlers.
                c39679fb9b80d23ff2b9c17a79f87ec57 options = c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5;
                global::System.Windows.Forms.CheckState state = cedb28050191a8634db0b47d7ffc90be1.CheckState;
                options.c43d20d05c617bb35bb9c94cbac53e9c0 = state == global::System.Windows.Forms.CheckState.Checked;

                NotifyOptionsChanged();
            }
            catch (global::System.Exception ex)
            {
                global::ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }


        private void OptionCheckBox4_CheckedChanged(global::System.Object sender, global::System.EventArgs e)
        {

            if ((!c5897f1a9f741c182978fdaf0cad4194e))
            {
                return;
            }
            try
            {

                c39679fb9b80d23ff2b9c17a79f87ec57 options = c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5;
                global::System.Windows.Forms.CheckState state = cac3cdee84666ceec13ed3c0bcd3e669b.CheckState;
                options.cd434669f3aa3836190d4bccc3bba47e2 = state == global::System.Windows.Forms.CheckState.Checked;

                // Only this handler also sends the layout notification, and it sends it before the
                // general options notification, so the owner's layout method runs first.
                NotifyOwnerLayoutChanged();
                NotifyOptionsChanged();
            }
            catch (global::System.Exception ex)
            {
                global::ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }


        private void OptionCheckBox5_CheckedChanged(global::System.Object sender, global::System.EventArgs e)
        {

            if ((!c5897f1a9f741c182978fdaf0cad4194e))
            {
                return;
            }
            try
            {

                c39679fb9b80d23ff2b9c17a79f87ec57 options = c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5;
                global::System.Windows.Forms.CheckState state = cc06dccae42ee06d9e1d684a975abbd6b.CheckState;
                options.ccdedc6adad0cb267e1ede983b770914d = state == global::System.Windows.Forms.CheckState.Checked;

                NotifyOptionsChanged();
            }
            catch (global::System.Exception ex)
            {
                global::ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }


        private void OptionCheckBox6_CheckedChanged(global::System.Object sender, global::System.EventArgs e)
        {
            if ((!c5897f1a9f741c182978fdaf0cad4194e))
            {
                return;
            }
            try
            {

                c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c9a52752dfe849578c35ee8b6fc28e54b = cd367d2d36cafd93770bad751d94a9d7d.CheckState == global::System.Windows.Forms.CheckState.Checked;

                NotifyOptionsChanged();
            }
            catch (global::System.Exception ex)
            {
                global::ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }


        private void OptionCheckBox7_CheckedChanged(global::System.Object sender, global::System.EventArgs e)
        {
            if ((!c5897f1a9f741c182978fdaf0cad4194e))
            {
                return;
            }
            try
            {

                c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.ce9bc58c3569c4224e18a511927dad1ab = c2140ad154614a239b34ff94313e694ac.CheckState == global::System.Windows.Forms.CheckState.Checked;

                NotifyOptionsChanged();
            }
            catch (global::System.Exception ex)
            {
                global::ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }


        private void OptionCheckBox8_CheckedChanged(global::System.Object sender, global::System.EventArgs e)
        {

            if ((!c5897f1a9f741c182978fdaf0cad4194e))
            {
                return;
            }
            try
            {

                c39679fb9b80d23ff2b9c17a79f87ec57 options = c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5;
                global::System.Windows.Forms.CheckState state = c3675bc43f5d8e622900fc104f29a25b4.CheckState;
                options.c65e0dd5c60f648b1fa6bf88a6dc47afd = state == global::System.Windows.Forms.CheckState.Checked;

                NotifyOptionsChanged();
            }
            catch (global::System.Exception ex)
            {
                global::ClassLibrary1.GEHandlerModule.GEHandler(ex);
            }
        }




        /// <summary>
        /// Unlike the check box handlers, this runs without the flag check and without a try/catch,
        /// so an exception here leaves the click handler.
        /// </summary>
        private void ButtonDefaults_Click(global::System.Object sender, global::System.EventArgs e)
        {
            // Each default is written to the options object first and then read back for display,
            // so the text box shows exactly the stored value.
            c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.ce00eaa7a585b5dcc80f6858e5e19b55e = 3;
            cb3ad82916e1d4fc74f64b40f2e32405d.Text = global::System.Convert.ToString(c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.ce00eaa7a585b5dcc80f6858e5e19b55e);
            
            c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c2af3c13f40a41349255ca80bcbcc3c35 = 0.7;
            // Convert.ToString uses the current culture, so for example 0.7 appears as 0,7 where a
            // comma is the decimal separator.
            c5a7b009c7f0523fa4f16fa56ed31cab1.Text = global::System.Convert.ToString(c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c2af3c13f40a41349255ca80bcbcc3c35);
            
            // The same value goes into a second text box, so both boxes agree after a reset.
            c02997aa127ab51f9417a926be3e2eefc.Text = global::System.Convert.ToString(c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c2af3c13f40a41349255ca80bcbcc3c35);

            c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c9eed6322a925b4cb8090c1a296e42381 = 0.15;
            ce5b57fb3d406051c16f99b94944ec75e.Text = global::System.Convert.ToString(c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c9eed6322a925b4cb8090c1a296e42381);

            c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c305ae2f94e6508ea43351b2c5e2537ab = 15;
            cae21e023990507ea9245e1b98043cc7c.Text = global::System.Convert.ToString(c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c305ae2f94e6508ea43351b2c5e2537ab);

            // If the button was not already checked, setting Checked raises its CheckedChanged
            // event, which happens before the defaults notification below.
            optionMetropolisAlgorithm_RandomWalk.Checked = true;
            // Called last, once every default and its text box have been updated.
            NotifyDefaultsRestored();
        }

        /// <summary>
        /// Calls the owner's options-changed method, or does nothing if no owner is set; every
        /// check box handler ends here.
        /// </summary>
        private void NotifyOptionsChanged()
        {
            if (null != c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb)
            {
                c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb.c458ca00087285bfc27d78eec91773d8c();
            }
        }

        /// <summary>
        /// Same null guard as above, calling the owner method used after defaults are restored.
        /// </summary>
        private void NotifyDefaultsRestored()
        {
            if (null != c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb)
            {
                c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb.cac97990b868b508909a8d59342c445bd();
            }
        }

        /// <summary>
        /// Forwards to a third owner method under the same null guard.
        /// </summary>
        private void NotifyOwnerUpdate()
        {
            if (null != c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb)
            {
                c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb.c65d952c923d9473d8a06fce1ae22d642();
            }
        }

        /// <summary>
        /// Forwards the layout notification that the fourth check box handler sends before its
        /// options notification.
        /// </summary>
        private void NotifyOwnerLayoutChanged()
        {
            if (null != c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb)
            {
                c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb.c0fd830bcdc2389aea8f08e422375ca45();
            }
        }

        /// <summary>
        /// True when no owner object is set, which is also the case in which each Notify helper
        /// above does nothing.
        /// </summary>
        private bool IsOwnerMissing()
        {
            return (c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb == null);
        }
    }

}
