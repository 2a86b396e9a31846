/*
 * Cosine token taking degrees, converted to radians before Math.Cos; example: 60 gives about 0.5.
 */
using System;

namespace Lorsanex.MathComputer.Generic
{
    public class Cos : Function
    {
        public override double Compute(double value)
        {
            return Math.Cos(value * Math.PI / 180);
        }

        public override string Text
        {
            get { return "Cos"; }
        }
    }
}
