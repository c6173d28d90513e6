/*
 * Drives the licensing library's modal screens from tests. Each test builds a TLLInterface over a
 * throwaway RegistryChunk and schedules WhenOpen callbacks, then calls a Show method that blocks
 * in ShowDialog. While the dialog's modal loop runs, a timer tick finds the form by type name,
 * reads or clicks controls located through All and Find, and records what it saw. When the Show
 * call returns, the test compares the dialog result and that record. WhenOpen must be scheduled
 * before the Show call, because nothing else runs on the thread until the dialog closes.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using JalteVex.EasyIntegration;
using Xunit;

namespace JalteVex.Tests
{
    public class ScreenTests
    {
        /// <summary>
        /// Runs the action on the first open form of the named type, from a timer on the test's
        /// own thread, which ticks inside the modal loop of ShowDialog.
        /// </summary>
        private static void WhenOpen(string formType, int interval, Action<Form> action)
        {
            // With only System and System.Windows.Forms imported, this is the Forms timer, whose
            // ticks are dispatched by the creating thread's message loop; that is why they fire
            // inside ShowDialog. The interval is in milliseconds.
            Timer timer = new Timer { Interval = interval };
            timer.Tick += (sender, e) =>
            {
                // Matches the exact short type name; while no such form is open, the timer keeps
                // polling every interval.
                Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == formType);
                if (form != null)
                {
                    // Stopping before the action makes it run only once, even when the action
                    // opens a nested dialog whose loop keeps dispatching ticks.
                    timer.Stop();
                    action(form);
                }
            };
            timer.Start();
        }

        private static IEnumerable<Control> All(Control parent)
        {
            // Depth-first, each control followed by its descendants: a form holding a GroupBox
            // that holds a TextBox yields GroupBox, then TextBox.
            return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));
        }

        private static T Find<T>(Form form, string text) where T : Control
        {
            // First throws when no control of type T has exactly this text. With duplicate texts,
            // the earliest in the walk wins.
            return All(form).OfType<T>().First(c => c.Text == text);
        }

        [Fact]
        public void NagScreenClosesItselfWithAutoClose()
        {
            // A fresh registry key with no license, removed on dispose.
            using (RegistryChunk setup = new RegistryChunk())
            {
                TLLInterface licensing = new TLLInterface(setup.Chunk);
                licensing.NagScreenConfig.AutoClose = true;
                licensing.NagScreenConfig.CloseTimeout = 1;
                licensing.NagScreenConfig.MoreInformationText = "More information";
                // Should AutoClose fail, the OK button ends the dialog with another result.
                WhenOpen("NagScreenForm", 15000, form => Find<Button>(form, licensing.NagScreenConfig.OKButtonText).PerformClick());
                // The fallback click is scheduled at 15 s, beyond the 10 s upper bound, so if
                // auto-close fails, both the result check and the range check fail.
                Stopwatch watch = Stopwatch.StartNew();
                Assert.Equal(DialogResult.Cancel, licensing.ShowNagScreen());
                Assert.InRange(watch.Elapsed.TotalSeconds, 0.9, 10);
            }
        }

        [Fact]
        public void NagScreenEnterLicenseOpensTheRegistrationForm()
        {
            using (RegistryChunk setup = new RegistryChunk())
            {
                TLLInterface licensing = new TLLInterface(setup.Chunk);
                licensing.NagScreenConfig.CloseTimeout = 0;
                licensing.NagScreenConfig.ShowEnterLicenseButton = true;
                licensing.NagScreenConfig.PurchaseLink = "http://127.0.0.1/buy";
                List<string> seen = new List<string>();
                // Both timers poll at 200 ms. The nag tick records "True", then the Enter License
                // click opens LicenseForm inside that tick. The LicenseForm timer then fires in
                // the nested loop, records the name and closes the form. Only after that does the
                // OK click run, which gives the recorded order.
                WhenOpen("LicenseForm", 200, form =>
                {
                    seen.Add(form.GetType().Name);
                    form.Close();
                });
                WhenOpen("NagScreenForm", 200, form =>
                {
                    seen.Add(Find<Label>(form, licensing.NagScreenConfig.PurchaseLinkText).Visible.ToString());
                    Find<Button>(form, licensing.NagScreenConfig.EnterLicenseButtonText).PerformClick();
                    Find<Button>(form, licensing.NagScreenConfig.OKButtonText).PerformClick();
                });
                Assert.Equal(DialogResult.Ignore, licensing.ShowNagScreen());
                Assert.Equal(new[] { "True", "LicenseForm" }, seen);
            }
        }

        [Fact]
        public void RegistrationFormRunsEachCallAndCloses()
        {
            // The listener's URL becomes the chunk's API URL, so online calls reach loopback and
            // get the fixed refusal text.
            using (RefusingListener server = new RefusingListener())
            using (RegistryChunk setup = new RegistryChunk(server.Url))
            {
                TLLInterface licensing = new TLLInterface(setup.Chunk);
                // The test picks controls by position in this list, so it depends on the
                // translation order.
                List<string> texts = licensing.RegistrationFormTranslations;
                List<string> seen = new List<string>();
                WhenOpen("LicenseForm", 200, form =>
                {
                    // Single throws unless exactly one plain Label exists; that label is the
                    // status line.
                    Label status = All(form).OfType<Label>().Single(l => !(l is LinkLabel));
                    seen.Add(form.Text);
                    seen.Add(Find<LinkLabel>(form, texts[2]).Visible.ToString());
                    Find<Button>(form, texts[1]).PerformClick();
                    // The status is expected to equal the listener's reply, so the click has
                    // already sent a request and shown the answer by the time PerformClick
                    // returns.
                    seen.Add(status.Text);
                    Find<CheckBox>(form, texts[3]).Checked = true;
                    GroupBox advanced = Find<GroupBox>(form, texts[4]);
                    seen.Add(advanced.Visible.ToString());
                    TextBox[] boxes = advanced.Controls.OfType<TextBox>().ToArray();
                    // The read-only box is expected to hold the hardware ID.
                    seen.Add(boxes.Single(b => b.ReadOnly).Text);
                    boxes.Single(b => !b.ReadOnly).Text = "not a license!";
                    Find<Button>(form, texts[6]).PerformClick();
                    // Expected "False", the same text Register returns for input that is not a
                    // license.
                    seen.Add(status.Text);
                    Find<Button>(form, texts[7]).PerformClick();
                });
                Assert.Equal(DialogResult.Cancel, licensing.ShowRegistrationForm(null, "Title", "http://127.0.0.1/buy"));
                Assert.Equal(new[] { "Title", "True", TestData.Refusal, "True", licensing.GetActualHardwareID(), "False" }, seen);
                // NextRequest waits up to 20 s for a request body, which must carry the hardware
                // ID.
                Assert.Contains(licensing.GetActualHardwareID(), server.NextRequest());
            }
        }

        [Fact]
        public void RegistrationFormWithoutOnlineActivationOrAdvancedOptions()
        {
            using (RegistryChunk setup = new RegistryChunk())
            {
                TLLInterface licensing = new TLLInterface(setup.Chunk);
                licensing.RegistrationFormConfig.DisableAutomaticOnlineActivation = true;
                licensing.RegistrationFormConfig.HideAdvancedOptions = true;
                List<string> texts = licensing.RegistrationFormTranslations;
                List<bool> seen = new List<bool>();
                WhenOpen("LicenseForm", 200, form =>
                {
                    seen.Add(Find<Button>(form, texts[0]).Enabled);
                    seen.Add(Find<Button>(form, texts[1]).Enabled);
                    seen.Add(Find<CheckBox>(form, texts[3]).Visible);
                    seen.Add(Find<LinkLabel>(form, texts[2]).Visible);
                    form.Close();
                });
                Assert.Equal(DialogResult.Cancel, licensing.ShowRegistrationForm());
                // With both options set and no purchase link passed, both buttons are disabled and
                // the checkbox and link are hidden.
                Assert.Equal(new[] { false, false, false, false }, seen);
            }
        }
    }
}
