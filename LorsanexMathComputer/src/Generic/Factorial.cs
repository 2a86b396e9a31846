/*
 * Postfix factorial operation: Compute multiplies the whole-number part of the value down to 1,
 * and Text gives the symbol shown after a number.
 */
namespace Lorsanex.MathComputer.Generic
{
    public class Factorial:NumberDeal
    {
        #region NumberDeal 成员

        public override double Compute(double value)
        {
            try
            {
                double result = 1;
                // The value is truncated, so 4.7! is 4! = 24. Zero and negatives give 1.
                for (int i = (int)value; i > 0; i--)
                {
                    // For 5 the product runs 5×4×3×2×1 = 120.
                    result *= i;
                }
                return result;
            }
            catch { return 0; }
        }

        public override string Text
        {
            get { return "!"; }
        }

        #endregion
    }
}
