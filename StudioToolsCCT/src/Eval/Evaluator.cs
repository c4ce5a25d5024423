using System;
using System.Collections.Generic;
using System.Globalization;

namespace Eval
{
    /// <summary>
    /// Parses an arithmetic expression (+ - * /, ^ as power, parentheses, unary minus, numbers with
    /// a decimal point and named constants) and evaluates it with the values in mConstants.
    /// </summary>
    public class Evaluator
    {
        /// <summary>
        /// Values of the named constants; GetConstants puts every name of the expression here.
        /// </summary>
        protected Dictionary<string, double> mConstants = new Dictionary<string, double>();

        private Func<double> mCompiled;
        private string mText;
        private int mPos;
        private List<string> mNames;

        /// <summary>
        /// Parses the expression. Returns false when it is not valid; otherwise every name in it is
        /// put into mConstants, keeping the value a name already had (0 for a new one).
        /// </summary>
        public bool GetConstants(string expr)
        {
            mCompiled = null;
            mText = expr ?? string.Empty;
            mPos = 0;
            mNames = new List<string>();
            try
            {
                Func<double> compiled = ParseSum();
                SkipSpaces();
                if (mPos != mText.Length)
                {
                    return false;
                }
                mCompiled = compiled;
            }
            catch (FormatException)
            {
                return false;
            }

            var constants = new Dictionary<string, double>();
            foreach (string name in mNames)
            {
                double value;
                mConstants.TryGetValue(name, out value);
                constants[name] = value;
            }
            mConstants = constants;
            return true;
        }

        /// <summary>
        /// Evaluates the parsed expression. Throws when nothing valid was parsed, a constant has no
        /// value, a division by zero occurs or the result is not a finite number.
        /// </summary>
        public double Evaluate()
        {
            if (mCompiled == null)
            {
                throw new InvalidOperationException("No valid expression has been parsed.");
            }
            double result = mCompiled();
            if (double.IsNaN(result) || double.IsInfinity(result))
            {
                throw new ArithmeticException("The expression has no finite value.");
            }
            return result;
        }

        private Func<double> ParseSum()
        {
            Func<double> left = ParseProduct();
            while (true)
            {
                char op = Peek();
                if (op != '+' && op != '-')
                {
                    return left;
                }
                mPos++;
                Func<double> a = left, b = ParseProduct();
                left = op == '+' ? (Func<double>)(() => a() + b()) : () => a() - b();
            }
        }

        private Func<double> ParseProduct()
        {
            Func<double> left = ParseUnary();
            while (true)
            {
                char op = Peek();
                if (op != '*' && op != '/')
                {
                    return left;
                }
                mPos++;
                Func<double> a = left, b = ParseUnary();
                left = op == '*' ? (Func<double>)(() => a() * b()) : () => Divide(a(), b());
            }
        }

        private Func<double> ParseUnary()
        {
            char op = Peek();
            if (op == '-' || op == '+')
            {
                mPos++;
                Func<double> operand = ParseUnary();
                return op == '-' ? (Func<double>)(() => -operand()) : operand;
            }
            return ParsePower();
        }

        /// <summary>
        /// ^ binds tighter than unary minus on its left and is right-associative: -2^2 is -4 and
        /// 2^3^2 is 512.
        /// </summary>
        private Func<double> ParsePower()
        {
            Func<double> basis = ParsePrimary();
            if (Peek() != '^')
            {
                return basis;
            }
            mPos++;
            Func<double> exponent = ParseUnary();
            return () => Math.Pow(basis(), exponent());
        }

        private Func<double> ParsePrimary()
        {
            char c = Peek();
            if (c == '(')
            {
                mPos++;
                Func<double> inner = ParseSum();
                if (Peek() != ')')
                {
                    throw new FormatException("')' expected.");
                }
                mPos++;
                return inner;
            }

            int start = mPos;
            if (char.IsDigit(c) || c == '.')
            {
                while (mPos < mText.Length && (char.IsDigit(mText[mPos]) || mText[mPos] == '.'))
                {
                    mPos++;
                }
                // Throws FormatException for text such as "1.2.3" or a lone ".".
                double value = double.Parse(mText.Substring(start, mPos - start), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture);
                return () => value;
            }

            if (char.IsLetter(c) || c == '_')
            {
                while (mPos < mText.Length && (char.IsLetterOrDigit(mText[mPos]) || mText[mPos] == '_'))
                {
                    mPos++;
                }
                string name = mText.Substring(start, mPos - start);
                if (!mNames.Contains(name))
                {
                    mNames.Add(name);
                }
                return () => Constant(name);
            }

            throw new FormatException(string.Format("Unexpected '{0}' at position {1}.", c, mPos + 1));
        }

        private double Constant(string name)
        {
            double value;
            if (!mConstants.TryGetValue(name, out value))
            {
                throw new KeyNotFoundException(string.Format("The constant '{0}' has no value.", name));
            }
            return value;
        }

        private static double Divide(double a, double b)
        {
            if (b == 0)
            {
                throw new DivideByZeroException();
            }
            return a / b;
        }

        /// <summary>
        /// Skips blanks and returns the next character, or '\0' at the end.
        /// </summary>
        private char Peek()
        {
            SkipSpaces();
            return mPos < mText.Length ? mText[mPos] : '\0';
        }

        private void SkipSpaces()
        {
            while (mPos < mText.Length && char.IsWhiteSpace(mText[mPos]))
            {
                mPos++;
            }
        }
    }
}
