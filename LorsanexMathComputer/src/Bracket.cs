/*
 * Token for an opening or closing parenthesis; a new Bracket is Left by default, and Text shows (
 * for Left and ) otherwise, while Computer tracks nesting through Value.
 */
namespace Lorsanex.MathComputer
{
    public class Bracket : Input
    {
        public Bracket()
        {
            Value = BracketType.Left;
        }

        public Bracket(BracketType type)
        {
            Value = type;
        }

        public BracketType Value { get; set; }

        public override string Text
        {
            get
            {
                if (Value == BracketType.Left)
                    return "(";
                else
                    return ")";
            }
        }
    }

    public enum BracketType
    {
        Left,
        Right
    }
}
