/*
 * Sine token taking degrees, converted to radians before Math.Sin; example: 30 gives about 0.5.
 */
using System;

namespace Lorsanex.MathComputer.Generic
{
    public class Sin : Function
    {
        public override double Compute(double value)
        {
            return Math.Sin(value * Math.PI / 180);
        }

        public override string Text
        {
            get { return "Sin"; }
        }
    }
}
