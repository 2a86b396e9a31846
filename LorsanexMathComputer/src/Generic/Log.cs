/*
 * Base-10 logarithm token using Math.Log10; example: 100 gives 2, and negative input gives NaN.
 */
using System;

namespace Lorsanex.MathComputer.Generic
{
    public class Log : Function
    {
        public override double Compute(double value)
        {
            return Math.Log10(value);
        }

        public override string Text
        {
            get { return "Log"; }
        }
    }
}
