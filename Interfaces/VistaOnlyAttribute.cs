/*
 * Marks types as Vista-only and tells, for an object's runtime type, whether that mark makes it
 * unavailable. Both static checks depend on the shared IsOnVista flag.
 */
using System;

namespace Interfaces
{
    public class VistaOnlyAttribute : Attribute
    {
        public bool VistaOnly;
        /// <summary>
        /// Static and never assigned by this class, so it stays false until a caller sets it.
        /// </summary>
        public static bool IsOnVista;

        public VistaOnlyAttribute(bool vistaOnly)
        {
            VistaOnly = vistaOnly;
        }

        public VistaOnlyAttribute()
        {
            VistaOnly = true;
        }

        /// <summary>
        /// With onXP true, any type marked Vista-only counts as disabled; otherwise only when IsOnVista is
        /// false.
        /// </summary>
        public static bool IsDisabled(object obj, bool onXP)
        {
            var type = obj.GetType();
            var attribute = (VistaOnlyAttribute) Attribute.GetCustomAttribute(type, typeof (VistaOnlyAttribute));
            var vistaOnly = attribute != null && attribute.VistaOnly;
            if (onXP)
                return vistaOnly;
            return vistaOnly && !IsOnVista;
        }

        /// <summary>
        /// Gives the same result as IsDisabled(obj, false), but returns false before touching obj
        /// when IsOnVista is true.
        /// </summary>
        public static bool IsVistaOnly(object obj)
        {
            if (IsOnVista)
                return false;
            var type = obj.GetType();
            var attribute = (VistaOnlyAttribute) Attribute.GetCustomAttribute(type, typeof (VistaOnlyAttribute));
            return attribute != null && attribute.VistaOnly;
        }
    }
}
