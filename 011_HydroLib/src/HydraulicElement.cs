/*
 * Bundles seven double values into one mutable value type, filled all at once by the constructor
 * and then read or changed one at a time through matching properties. No value is checked or
 * derived from another, so any double, including negative, infinite or NaN values, is stored
 * exactly as given.
 */
namespace HydroLib
{
    /// <summary>
    /// As a struct, each assignment or pass by value copies all seven fields, so setting a property
    /// on a copy leaves the source unchanged; a default instance holds zero in every field.
    /// </summary>
    public struct HydraulicElement
    {
        private double z,
                       a,
                       b,
                       l,
                       r,
                       q,
                       c;

        /// <summary>
        /// Arguments are stored in parameter order, and since all seven are double, swapping two at
        /// a call site still compiles.
        /// </summary>
        public HydraulicElement(double z,
                                double a,
                                double b,
                                double l,
                                double r,
                                double q,
                                double c)
        {
            this.z = z;
            this.a = a;
            this.b = b;
            this.l = l;
            this.r = r;
            this.q = q;
            this.c = c;
        }
        #region ‘⁄Œ™Ω‰√Ê÷∆∂®µƒ“˝”√Ω”ø⁄
        /// <summary>
        /// This property and the six after it read and write their backing fields directly, with no
        /// check or side effect.
        /// </summary>
        public double Z
        {
            get
            {
                return z;
            }
            set
            {
                z = value;
            }
        }
        public double A
        {
            get
            {
                return a;
            }
            set
            {
                a = value;
            }
        }
        public double B
        {
            get
            {
                return b;
            }
            set
            {
                b = value;
            }
        }
        public double L
        {
            get
            {
                return l;
            }
            set
            {
                l = value;
            }
        }
        public double R
        {
            get
            {
                return r;
            }
            set
            {
                r = value;
            }
        }
        public double Q
        {
            get
            {
                return q;
            }
            set
            {
                q = value;
            }
        }
        public double C
        {
            get
            {
                return c;
            }
            set
            {
                c = value;
            }
        }
        #endregion
    }
}
