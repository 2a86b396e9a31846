/*
 * Square-root token backed by Math.Sqrt and shown as √; negative input yields NaN rather than an
 * exception.
 */
using System;

namespace Lorsanex.MathComputer.Generic
{
    public class Sqrt:Function
    {
        #region Function 成员

        public override double Compute(double value)
        {
            return Math.Sqrt(value);
        }

        public override string Text
        {
            get { return "√"; }
        }

        #endregion
    }
}
