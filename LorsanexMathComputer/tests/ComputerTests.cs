/*
 * Tests the calculator's Computer class from the outside. Expressions are built from
 * space-separated tokens, with each token turned into an Input and added in order. The tests check
 * that out-of-sequence input is rejected and leaves the expression unchanged, that results follow
 * operator levels and brackets, and that unfinished expressions are refused. They also cover how
 * Backspace and Clear affect bracket balance, how ToString formats the expression, and what the
 * individual functions and constants return.
 */
using System;
using System.Globalization;
using System.Linq;
using Lorsanex.MathComputer.Generic;
using Xunit;

namespace Lorsanex.MathComputer.Tests
{
    public class ComputerTests
    {
        /// <summary>
        /// A token Add must reject; its "?" text is the lookup key for the unrecognised-input case.
        /// </summary>
        class Unknown : Input
        {
            public override string Text { get { return "?"; } }
        }

        // One input for each space-separated token: a number, an operator, a bracket or a function.
        static Input Token(string token)
        {
            double value;
            // Numbers are tried first, so "-2" becomes the number -2 while a lone "-" falls
            // through to Minus.
            if (double.TryParse(token, NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                return new Number(value);
            switch (token)
            {
                case "+": return new Plus();
                case "-": return new Minus();
                case "×": return new Product();
                case "÷": return new Divide();
                case "^": return new Pow();
                case "(": return new Bracket();
                case ")": return new Bracket(BracketType.Right);
                case "!": return new Factorial();
                case "Sin": return new Sin();
                case "√": return new Sqrt();
                case "π": return new PI();
                case "e": return new E();
                default: return new Unknown();
            }
        }

        static Computer Build(string expression)
        {
            var computer = new Computer();
            // RemoveEmptyEntries makes an empty expression produce a Computer with no inputs,
            // which the empty-string cases rely on.
            foreach (var token in expression.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                computer.Add(Token(token));
            return computer;
        }

        [Fact]
        public void AddBuildsTheExpressionInEntryOrder()
        {
            var computer = new Computer();
            // This Add overload takes a plain number, and its input shows as "2", the same as a
            // Number added directly.
            computer.Add(2);
            computer.Add(new Plus());
            computer.Add(new Number(3));
            Assert.Equal(new[] { "2", "+", "3" }, computer.Select(input => input.Text));
            Assert.Equal(5, computer.Compute());
        }

        [Theory]
        [InlineData("", "+", "不能使用运算符开头。")]
        [InlineData("2", "3", "不能连续输入数字。")]
        [InlineData("( 2 )", "3", "不能在反括号后添加数字。")]
        [InlineData("2", "Sin", "不能在数字后添加函数。")]
        [InlineData("2 +", "×", "不能在运算符后添加运算符。")]
        [InlineData("Sin", "+", "不能在函数后添加运算符。")]
        [InlineData("2", ")", "括号不成对。")]
        [InlineData("2 +", "!", "只能在数字后添加数字运算符。")]
        [InlineData("3 !", "2", "不能连续输入数字。")]
        [InlineData("3 !", "Sin", "不能在数字后添加函数。")]
        [InlineData("3 !", "(", "不能在数字后添加括号。")]
        [InlineData("2", "?", "不能识别的输入。")]
        public void AddRefusesAnInputOutOfSequence(string before, string token, string message)
        {
            var computer = Build(before);
            // A rejected Add throws ArgumentException, and its message identifies which sequencing
            // rule was broken.
            var error = Assert.Throws<ArgumentException>(() => computer.Add(Token(token)));
            Assert.Equal(message, error.Message);
            // A failed Add must leave the expression as it was, and ToString joins input texts
            // without spaces.
            Assert.Equal(before.Replace(" ", ""), computer.ToString());
        }

        [Theory]
        [InlineData("2 + 3 × 4", 14)]
        [InlineData("2 × 3 ^ 2 - 1", 17)]
        [InlineData("2 ^ 3 ^ 2", 64)]
        [InlineData("8 ÷ 2 ÷ 2", 2)]
        [InlineData("10 - 3 + 2", 9)]
        [InlineData("2 × ( ( 1 + 2 ) × ( 3 - 1 ) )", 12)]
        [InlineData("√ 16 + √ ( 9 + 7 )", 8)]
        [InlineData("2 + Sin ( 30 ) × 2", 3)]
        [InlineData("3 ! + 2 × 3 !", 18)]
        [InlineData("1 + ( 2 ) × 3", 7)]
        [InlineData("10 - ( 2 + 3 ) × 2", 0)]
        [InlineData("1 + 2 × ( 3 ) ^ 2", 19)]
        [InlineData("√ √ 16 + √ √ ( 80 + 1 ) × 2", 8)]
        [InlineData("", 0)]
        public void ComputeFollowsOperatorLevelsAndBrackets(string expression, double expected)
        {
            // Equal levels evaluate left to right, so "2 ^ 3 ^ 2" is (2^3)^2 = 64, not 2^9, and "8
            // ÷ 2 ÷ 2" is 2. Compare to 10 decimal places.
            Assert.Equal(expected, Build(expression).Compute(), 10);
        }

        [Theory]
        [InlineData("( 2")]
        [InlineData("2 +")]
        [InlineData("√")]
        public void AnUnfinishedExpressionIsNotReadyAndComputeRefusesIt(string expression)
        {
            var computer = Build(expression);
            Assert.False(computer.IsReady);
            Assert.Equal("式子未输入完全。", Assert.Throws<ArgumentException>(() => computer.Compute()).Message);
        }

        [Fact]
        public void BackspaceAndClearKeepTheCountOfOpenBrackets()
        {
            var computer = Build("( 2 )");
            // Removing ")" reopens the bracket, so the expression is no longer ready.
            computer.Backspace();
            Assert.False(computer.IsReady);
            computer.Backspace();
            computer.Backspace();
            Assert.True(computer.IsReady);
            Assert.Equal("", computer.ToString());
            // Backspace on an empty expression must not throw.
            computer.Backspace();
            computer.Add(new Bracket());
            // Clear also resets the open-bracket count, so a following ")" has no partner and is
            // refused.
            computer.Clear();
            Assert.True(computer.IsReady);
            Assert.Throws<ArgumentException>(() => computer.Add(new Bracket(BracketType.Right)));
        }

        [Fact]
        public void ToStringShowsNegativesInBracketsAndConstantsBySymbol()
        {
            // The literal -2 is shown as "(-2)", and the constants are shown by their symbols.
            Assert.Equal("π×e+(-2)", Build("π × e + -2").ToString());
        }

        [Fact]
        public void InsideBracketWrapsOnlyAFinishedExpression()
        {
            var computer = Build("1 + 2");
            // A finished "1+2" is wrapped in brackets, so a following "×3" applies to the whole
            // sum, giving 9.
            Assert.True(computer.InsideBracket());
            computer.Add(new Product());
            computer.Add(3);
            Assert.Equal("(1+2)×3", computer.ToString());
            Assert.Equal(9, computer.Compute());
            computer = Build("1 +");
            // An unfinished expression is not wrapped and is left unchanged.
            Assert.False(computer.InsideBracket());
            Assert.Equal("1+", computer.ToString());
        }

        [Theory]
        [InlineData("Sin", 30, 0.5)]
        [InlineData("Cos", 60, 0.5)]
        [InlineData("Tan", 45, 1)]
        [InlineData("Ln", 1, 0)]
        [InlineData("Log", 1000, 3)]
        [InlineData("√", 16, 4)]
        [InlineData("!", 4.7, 24)]
        [InlineData("!", -3, 1)]
        [InlineData("!", 21, 51090942171709440000.0)]
        public void GenericInputsCompute(string name, double value, double expected)
        {
            var inputs = new Input[] { new Sin(), new Cos(), new Tan(), new Ln(), new Log(), new Sqrt(), new Factorial() };
            var input = inputs.First(i => i.Text == name);
            // Factorial is not a Function, so it is computed through the NumberDeal cast instead.
            var result = input is Function ? ((Function)input).Compute(value) : ((NumberDeal)input).Compute(value);
            Assert.Equal(expected, result, 10);
        }

        [Fact]
        public void ConstantsGiveTheirValues()
        {
            Assert.Equal(Math.E, new E().Value);
            Assert.Equal(Math.PI, new PI().Value);
            // Qualified to avoid a clash with System.Random. The value must lie in [0, 1).
            var random = new Generic.Random().Value;
            Assert.True(random >= 0 && random < 1);
        }
    }
}
