/*
 * Holds a calculator-style expression as a list of Input tokens and evaluates it. Add checks each
 * new token against the previous one and keeps bc, the count of brackets still open, so the list
 * stays well formed; Backspace undoes one token and its effect on bc. Compute requires IsReady,
 * then walks the tokens left to right with a running result, handing each multi-token operand,
 * bracket body or function argument to a fresh Computer that rebuilds it through Add and evaluates
 * it recursively. Operator Level decides how far a right operand reaches.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lorsanex.MathComputer
{
    public class Computer:IEnumerable<Input>
    {
        /// <summary>
        /// Tokens in entry order; Compute relies on Add having enforced the adjacency rules on
        /// them.
        /// </summary>
        internal List<Input> inputs;
        /// <summary>
        /// Incremented for each accepted left bracket and decremented for each accepted right one,
        /// so it is the number still open; Add refuses a right bracket at zero and IsReady needs
        /// zero.
        /// </summary>
        internal int bc;//反括号数量

        public Computer()
        {
            inputs = new List<Input>();
        }

        /// <summary>
        /// Resets bc too, otherwise IsReady and the right-bracket check would keep using the old
        /// count.
        /// </summary>
        public void Clear()
        {
            inputs.Clear();
            bc = 0;
        }

        /// <summary>
        /// Wraps the value in a plain Number so the Number rules in Add apply.
        /// </summary>
        public void Add(double value)
        {
            Add(new Number(value));
        }

        /// <summary>
        /// Accepts a token only if it may follow the current last token, otherwise throws
        /// ArgumentException and leaves the list and bc unchanged; any Input that is not a Number,
        /// Function, Operator, Bracket or NumberDeal is rejected.
        /// </summary>
        public void Add(Input input)
        {
            // Null when the list is empty: numbers, functions and left brackets may then start the
            // expression, operators and number deals may not.
            Input lastInput = inputs.LastOrDefault();
            // A number or function may not follow a Number, NumberDeal or closing bracket, as two
            // operands would then stand side by side with no operator between them.
            if (input is Number)
            {
                if (lastInput != null)
                {
                    if (lastInput is Number || lastInput is NumberDeal)
                        throw new ArgumentException("不能连续输入数字。");
                    else if (lastInput is Bracket && ((Bracket)lastInput).Value == BracketType.Right)
                        throw new ArgumentException("不能在反括号后添加数字。");
                }
            }
            else if (input is Function)
            {
                if (lastInput != null)
                {
                    if (lastInput is Number || lastInput is NumberDeal)
                        throw new ArgumentException("不能在数字后添加函数。");
                    else if (lastInput is Bracket && ((Bracket)lastInput).Value == BracketType.Right)
                        throw new ArgumentException("不能在反括号后添加函数。");
                }
            }
            else if (input is Operator)
            {
                // An operator needs a left operand, so it cannot come first or follow a function,
                // another operator or an opening bracket.
                if (lastInput == null)
                {
                    throw new ArgumentException("不能使用运算符开头。"); 
                }
                else
                {
                    if (lastInput is Function)
                        throw new ArgumentException("不能在函数后添加运算符。");
                    else if (lastInput is Operator)
                        throw new ArgumentException("不能在运算符后添加运算符。");
                    else if (lastInput is Bracket && ((Bracket)lastInput).Value == BracketType.Left)
                        throw new ArgumentException("不能在括号后添加函数。");
                }
            }
            else if (input is Bracket)
            {
                if (((Bracket)input).Value == BracketType.Left)
                {
                    if (lastInput is Number || lastInput is NumberDeal)
                        throw new ArgumentException("不能在数字后添加括号。");
                    else if (lastInput is Bracket && ((Bracket)lastInput).Value == BracketType.Right)
                        throw new ArgumentException("不能在反括号后添加括号。");
                    // Counted only after the checks pass, so a rejected bracket leaves bc as it
                    // was.
                    bc++;
                }
                else
                {
                    // A closing bracket must match an earlier unclosed one and follow something
                    // that can end an operand, so an empty pair () is refused.
                    if (bc < 1)
                        throw new ArgumentException("括号不成对。");
                    if (lastInput is Operator)
                        throw new ArgumentException("不能在运算符后添加反括号。");
                    else if (lastInput is Function)
                        throw new ArgumentException("不能在函数后添加反括号。");
                    else if (lastInput is Bracket && ((Bracket)lastInput).Value == BracketType.Left)
                        throw new ArgumentException("不能在括号后添加反括号。");
                    bc--;
                }
            }
            else if (input is NumberDeal)
            {
                // Read as (lastInput is Number) == false, so a number deal is accepted only
                // directly after a Number; on an empty list lastInput is null and it throws.
                if (lastInput is Number == false || (lastInput is Bracket && ((Bracket)lastInput).Value == BracketType.Right))
                    throw new ArgumentException("只能在数字后添加数字运算符。");
            }
            else
                throw new ArgumentException("不能识别的输入。");
            // Reached only when every check for the token's kind passed.
            inputs.Add(input);
        }

        /// <summary>
        /// Reverses Add's bc change before removing a bracket: deleting a left bracket closes one
        /// open level, deleting a right one reopens one. On an empty list LastOrDefault is null,
        /// nothing is counted and Remove finds nothing.
        /// </summary>
        public void Backspace()
        {
            if (inputs.LastOrDefault() is Bracket)
            {
                if (((Bracket)inputs.LastOrDefault()).Value == BracketType.Left)
                    bc--;
                else
                    bc++;
            }
            inputs.Remove(inputs.LastOrDefault());
        }

        /// <summary>
        /// Folds the tokens into result left to right: a leading Number, bracket or function sets
        /// it, an Operator combines it with the right operand it reaches, and a NumberDeal
        /// transforms it. Bracket bodies and multi-token operands go to a child Computer, so
        /// nesting is handled by recursion. An empty list returns 0.
        /// </summary>
        public double Compute()
        {
            // Balanced brackets and a last token that can end an operand are what the inputs[i +
            // 1] lookups below depend on.
            if (!IsReady)
                throw new ArgumentException("式子未输入完全。");
            double result = 0;
            for (int i = 0; i < inputs.Count; i++)
            {
                var input = inputs[i];
                if (input is Number)
                    result = ((Number)input).Value;
                else if (input is Operator)
                {
                    // The right operand runs until the first operator outside brackets whose Level
                    // is not higher than this one's. Example: in 2 + 3 × 4 - 1, + reaches over 3 ×
                    // 4 (Level 1) and stops at - (Level 0), giving 2 + 12 = 14, then - takes the
                    // single 1 for 13. Equal levels stop the span, so 2 ^ 3 ^ 2 is computed as (2
                    // ^ 3) ^ 2 = 64.
                    if (inputs[i + 1] is Number || inputs[i + 1] is Function || inputs[i + 1] is Bracket)
                    {
                        // Bracket depth with the sign reversed: a left bracket lowers it and a
                        // right one raises it, so it is 0 only outside brackets and operators
                        // inside them never end the span.
                        int bc = 0;
                        int j;
                        for (j = i + 1; j < inputs.Count; j++)
                        {
                            if (bc == 0)
                            {
                                if (inputs[j] is Operator)
                                {
                                    if (((Operator)inputs[j]).Level <= ((Operator)input).Level)
                                        break;
                                }
                            }
                            if (inputs[j] is Bracket)
                            {
                                if (((Bracket)inputs[j]).Value == BracketType.Right)
                                    bc++;
                                else
                                    bc--;
                            }
                        }
                        // j - i - 1 is the number of operand tokens; more than one means a
                        // function, bracket or deal is involved, so they are rebuilt and evaluated
                        // by a child Computer.
                        if (j - i - 1 > 1)
                        {
                            Computer computer = new Computer();
                            for (int k = i + 1; k < j; k++)
                                computer.Add(inputs[k]);
                            result = ((Operator)input).Compute(result, computer.Compute());
                            // Leaves i just before the stopping operator so the loop's i++ lands
                            // on it; if the span reached the end, the loop simply finishes.
                            i = j - 1;
                        }
                        else
                        {
                            // A single operand token is a Number, since a function or bracket
                            // always brings further tokens with it.
                            result = ((Operator)input).Compute(result, ((Number)inputs[i + 1]).Value);
                            i++;
                        }
                    }
                    else if (inputs[i + 1] is Bracket)
                    {
                        int bc = 0;
                        Computer computer = new Computer();
                        for (int j = i + 2; j < inputs.Count; j++)
                        {
                            if (inputs[j] is Bracket)
                            {
                                if (((Bracket)inputs[j]).Value == BracketType.Right)
                                    if (bc == 0)
                                        break;
                                    else
                                        bc--;
                                else
                                    bc++;
                            }
                            computer.Add(inputs[j]);
                            i = j;
                        }
                        i++;
                        if (i < inputs.Count - 1 && inputs[i + 1] is NumberDeal)
                        {
                            i++;
                            result = ((Operator)input).Compute(result, ((NumberDeal)inputs[i]).Compute(computer.Compute()));
                        }
                        else
                            result = ((Operator)input).Compute(result, computer.Compute());
                    }
                }
                else if (input is Function)
                {
                    // With a bracket, the function applies to the whole bracketed value; with a
                    // function, to that function and its operand. Otherwise it applies to the single
                    // next number.
                    if (inputs[i + 1] is Bracket)
                    {
                        // Copies the tokens between the opening bracket at i + 1 and its matching
                        // closing bracket; bc counts nested left brackets so only the matching
                        // right one stops the copy.
                        Computer computer = new Computer();
                        int bc = 0;
                        for (int j = i + 2; j < inputs.Count; j++)
                        {
                            if (inputs[j] is Bracket)
                            {
                                if (((Bracket)inputs[j]).Value == BracketType.Right)
                                    if (bc == 0)
                                        break;
                                    else
                                        bc--;
                                else
                                    bc++;
                            }
                            computer.Add(inputs[j]);
                            i = j;
                        }
                        // Overwrites result, because a function reaching this branch starts its
                        // expression; after an operator or bracket it is evaluated inside a child
                        // Computer.
                        result = ((Function)input).Compute(computer.Compute());
                        // i was left on the last copied token, so this moves it onto the closing
                        // bracket and the loop's i++ steps past it.
                        i++;
                    }
                    else if (inputs[i + 1] is Function)
                    {
                        // The copy ends at the number, or the closing bracket, that ends the inner
                        // function's operand.
                        Computer computer = new Computer();
                        for (int j = i + 1; j < inputs.Count; j++)
                        {
                            computer.Add(inputs[j]);
                            i = j;
                            // Checking the child's bc keeps a number inside the inner bracket from
                            // ending the copy. Example: Sin Cos ( 60 ) copies Cos, (, 60 and stops
                            // at ) where bc is back to 0.
                            if (computer.bc == 0 && (inputs[j] is Number || inputs[j] is Bracket))
                                break;
                        }
                        // No i++ here: i already sits on the last copied token.
                        result = ((Function)input).Compute(computer.Compute());
                    }
                    else
                    {
                        // Otherwise the next token is a Number, read directly and skipped with
                        // i++.
                        result = ((Function)input).Compute(((Number)inputs[i + 1]).Value);
                        i++;
                    }
                }
                else if (input is NumberDeal)
                    result = ((NumberDeal)input).Compute(result);
                else if (input is Bracket)
                {
                    // An opening bracket at this level starts the expression, so its body is
                    // copied with the same matching-bracket scan and its value becomes result.
                    Computer computer = new Computer();
                    int bc = 0;
                    for (int j = i + 1; j < inputs.Count; j++)
                    {
                        if (inputs[j] is Bracket)
                        {
                            if (((Bracket)inputs[j]).Value == BracketType.Right)
                                if (bc == 0)
                                    break;
                                else
                                    bc--;
                            else
                                bc++;
                        }
                        computer.Add(inputs[j]);
                        i = j;
                    }
                    result = computer.Compute();
                    // Moves i onto the closing bracket so the loop's i++ skips it.
                    i++;
                }
            }
            return result;
        }

        /// <summary>
        /// Builds the display form from each token's Text through Input.ToString; negative numbers
        /// appear in parentheses.
        /// </summary>
        public override string ToString()
        {
            string result = "";
            foreach (var input in inputs)
                result += input.ToString();
            return result;
        }

        /// <summary>
        /// True when no bracket is open and the last token can end an operand (Number, Bracket or
        /// NumberDeal); an empty list also counts as ready.
        /// </summary>
        public bool IsReady
        {
            get 
            {
                if (bc != 0)
                    return false;
                var input = inputs.LastOrDefault();
                if (input != null)
                    if (input is Number == false && input is Bracket == false && input is NumberDeal == false)
                        return false;
                return true;
            }
        }
        #region IEnumerable<Input> 成员

        /// <summary>
        /// Enumerates the token list itself, so changing the Computer during a foreach throws as
        /// with any List&lt;T&gt;.
        /// </summary>
        public IEnumerator<Input> GetEnumerator()
        {
            return inputs.GetEnumerator();
        }

        #endregion
        #region IEnumerable 成员

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return inputs.GetEnumerator();
        }

        #endregion

        /// <summary>
        /// Wraps the whole expression in one bracket pair when it is ready and reports whether it
        /// did. The pair is inserted directly rather than through Add, and bc stays correct because
        /// one left and one right bracket are added together.
        /// </summary>
        public bool InsideBracket()
        {
            if (IsReady)
            {
                inputs.Insert(0, new Bracket(BracketType.Left));
                inputs.Add(new Bracket(BracketType.Right));
                return true;
            }
            else
                return false;
        }
    }
}
