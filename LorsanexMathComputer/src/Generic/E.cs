/*
 * Number token fixed at Math.E, shown as e.
 */
using System;

namespace Lorsanex.MathComputer.Generic
{
    public class E:Number
    {
        public E()
            : base(Math.E)
        { }

        public override string Text
        {
            get { return "e"; }
        }
    }
}
