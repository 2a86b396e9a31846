/*
 * Tangent token taking degrees; 45 becomes π/4 radians before Math.Tan, giving about 1.
 */
using System;

namespace Lorsanex.MathComputer.Generic
{
    public class Tan : Function
    {
        public override double Compute(double value)
        {
            return Math.Tan(value * Math.PI / 180);
        }

        public override string Text
        {
            get { return "Tan"; }
        }
    }
}
