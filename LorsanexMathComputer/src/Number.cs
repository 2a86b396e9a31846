/*
 * Numeric operand token; Value is virtual so derived numbers can compute it on each read. Text
 * wraps negatives in parentheses, so 5 - -3 displays as 5-(-3).
 */
namespace Lorsanex.MathComputer
{
    public class Number : Input
    {
        public Number()
        {
            Value = 0;
        }

        public Number(double number)
        {
            Value = number;
        }

        public virtual double Value { get; set; }

        public override string Text
        {
            get 
            {
                if (Value >= 0)
                    return Value.ToString();
                else
                    return '(' + Value.ToString() + ')';
            }
        }
    }
}
