/*
 * Checks how VistaOnlyAttribute's two static queries treat a marked and an unmarked class under
 * both values of the shared IsOnVista flag.
 */
using Interfaces;
using NUnit.Framework;

namespace CSharpTests
{
    public class VistaOnlyAttributeTests
    {
        [VistaOnly] class Marked { }
        class Plain { }

        /// <summary>
        /// IsOnVista is static, so it is reset after each test to keep one test's setting from
        /// leaking into the next.
        /// </summary>
        [TearDown]
        public void Reset() { VistaOnlyAttribute.IsOnVista = false; }

        [Test]
        public void MarkedTweakIsDisabledOnlyBeforeVista()
        {
            VistaOnlyAttribute.IsOnVista = false;
            Assert.IsTrue(VistaOnlyAttribute.IsDisabled(new Marked(), false));
            Assert.IsTrue(VistaOnlyAttribute.IsVistaOnly(new Marked()));
            Assert.IsFalse(VistaOnlyAttribute.IsDisabled(new Plain(), false));
            Assert.IsFalse(VistaOnlyAttribute.IsVistaOnly(new Plain()));

            VistaOnlyAttribute.IsOnVista = true;
            Assert.IsFalse(VistaOnlyAttribute.IsDisabled(new Marked(), false));
            Assert.IsFalse(VistaOnlyAttribute.IsVistaOnly(new Marked()));
        }

        [Test]
        public void OnXPAnyMarkedTweakIsDisabled()
        {
            // IsOnVista is set to true here to show that onXP true overrides it: Marked still
            // counts as disabled while Plain does not.
            VistaOnlyAttribute.IsOnVista = true;
            Assert.IsTrue(VistaOnlyAttribute.IsDisabled(new Marked(), true));
            Assert.IsFalse(VistaOnlyAttribute.IsDisabled(new Plain(), true));
        }
    }
}
