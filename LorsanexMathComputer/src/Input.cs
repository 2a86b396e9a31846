/*
 * Base token type; ToString returns Text, so Computer's display concatenates each token's Text.
 */
namespace Lorsanex.MathComputer
{
    public abstract class Input
    {
        public override string ToString()
        {
            return Text;
        }

        public abstract string Text { get; }
    }
}
