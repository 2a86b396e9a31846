/*
 * Natural logarithm token; zero gives negative infinity and negative input NaN, as Math.Log does.
 */
using System;

namespace Lorsanex.MathComputer.Generic
{
    public class Ln : Function
    {
        public override double Compute(double value)
        {
            return Math.Log(value);
        }

        public override string Text
        {
            get { return "Ln"; }
        }
    }
}
