using Vallerix.Cmm.Server.Interface;
using Vallerix.Diagnostics;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace Vallerix.Cmm.Server.Ipp
{
    /// <summary>
    /// CommandParser transforms character strings to transactions.
    /// Each transaction has a commmand and what could be
    /// several responses.
    /// </summary>
    public class CommandParser : ICommandParser
    {
        private const int INITARGS = 64;
        private enum parserCmdErrorId
        {
            OK = 0,
            ARGUMENT_FIRST_PART_MUST_BE_TOOL_OR_FOUNDTOOL=1,
            ARGUMENT_FOURTH_PART_MUST_BE_ACT,
            ARGUMENT_FOURTH_PART_BAD,
            ARGUMENT_MUST_BE_A_NUMBER,
            ARGUMENT_MUST_BE_EVENT_TAG,
            ARGUMENT_MUST_BE_INTEGER,
            ARGUMENT_MUST_BE_POSITIVE,
            ARGUMENT_MUST_BE_STRING,
            ARGUMENT_MUST_END_WITH_EMPTY_PARENTHESES,
            ARGUMENT_MUST_END_WITH_NUMBER_IN_PARENTHESES,
            ARGUMENT_SECOND_PART_BAD,
            ARGUMENT_SECOND_PART_MUST_BE_GOTOPAR_OR_PTMEASPAR,
            ARGUMENT_THIRD_PART_BAD,
            BAD_ARGUMENTS,
            BAD_CHARACTER_AFTER_COMMAND_END,
            BAD_CHARACTER_AFTER_KEYWORD,
            BAD_COMMAND_ARGUMENTS,
            BAD_COMMAND_NAME,
            BAD_DOTS,
            BAD_E_NUMBER_EXPONENT_MUST_HAVE_ONE_TWO_OR_THREE_DIGITS,
            BAD_FIRST_ARGUMENT,
            BAD_IJK_NUMBERS,
            BAD_KEYWORD,
            BAD_NUMBER_MORE_THAN_16_DIGITS,
            BAD_NUMBER_NO_DIGITS,
            BAD_NUMBER_OF_THROUGHS,
            BAD_NUMBER_TWO_DECIMAL_POINTS,
            BAD_STRING,
            BAD_TAG_CHARACTER,
            C_ARGUMENT_USED_TWICE,
            DIAMETER_MUST_BE_POSITIVE,
            DIS_ARGUMENT_USED_TWICE,
            DIS_MUST_BE_FOLLOWED_BY_NUMBER_IN_PARENS,
            ER_ARGUMENT_USED_TWICE,
            EVENT_COMMAND_MUST_HAVE_EVENT_TAG,
            IJK_ARGUMENT_USED_TWICE,
            IJK_NOT_FOLLOWED_BY_ARGIJK,
            ILLEGAL_SPACE,
            MUST_HAVE_NO_ARGUMENTS,
            MUST_HAVE_ONE_ARGUMENT,
            MUST_HAVE_4_ARGUMENTS,
            MUST_HAVE_4_OR_8_ARGUMENTS,
            MUST_HAVE_7_ARGUMENTS,
            MUST_HAVE_7_OR_14_ARGUMENTS,
            NON_EVENT_COMMAND_MUST_NOT_HAVE_EVENT_TAG,
            NUMBER_THROUGH_MUST_BE_INTEGER,
            NUMBER_THROUGH_MUST_BE_POSITIVE,
            PHI_ARGUMENT_USED_TWICE,
            Q_ARGUMENT_USED_TWICE,
            R_ARGUMENT_USED_TWICE,
            SPACE_MISSING_AFTER_TAG,
            STEPW_MUST_BE_POSITIVE,
            TAG_NUMBER_OUT_OF_RANGE_FOR_EVENT_TAG,
            TAG_NUMBER_OUT_OF_RANGE_FOR_COMMAND_TAG,
            THETA_OUT_OF_RANGE,
            TIME_ARGUMENT_USED_TWICE,
            TIME_MUST_BE_FOLLOWED_BY_NUMBER_IN_PARENS,
            TOOL_A_ARGUMENT_USED_TWICE,
            TOOL_B_ARGUMENT_USED_TWICE,
            TOOL_C_ARGUMENT_USED_TWICE,
            X_ARGUMENT_USED_TWICE,
            X_NOT_FOLLOWED_BY_NUMBER_IN_PARENS,
            X_Y_Z_ALL_MISSING,
            Y_ARGUMENT_USED_TWICE,
            Y_NOT_FOLLOWED_BY_NUMBER_IN_PARENS,
            Z_ARGUMENT_USED_TWICE,
            Z_NOT_FOLLOWED_BY_NUMBER_IN_PARENS,
            ARGUMENT_SECOND_PART_MUST_BE_GOTOPAR_OR_PTMEASPAR_OR_OFFSET_OR_ER,
            ARGUMENT_FIRST_PART_MUST_BE_TOOL_OR_FOUNDTOOL_OR_PART,
            ARGUMENT_SECOND_PART_MUST_BE_TEMPERATURE_OR_XPANCOEFFICIENT,
            ARGUMENT_FIRST_PART_MUST_BE_SPHERE_OR_TOOL,
            ARGUMENT_USED_TWICE,
            LAST_CHAR_NOT_BRACKET,
            SHORT_INPUT,
            TOO_FEW_ARGUMENTS,
            A_ARGUMENT_USED_TWICE,
            B_ARGUMENT_USED_TWICE,
            MUST_BE_0_OR_1
        }

        /// <summary>
        /// Indexed by (int)parserCmdErrorId, as is ippErrors, so both arrays must keep exactly the
        /// enum's order and length. A value added to the enum needs an entry at the same position
        /// in each array, or messages and codes shift and the last values index past the end.
        /// </summary>
        private static string[] errorStrings =
        {
            "OK",
            "ARGUMENT FIRST PART MUST BE TOOL OR FOUNDTOOL",
            "ARGUMENT FOURTH PART MUST BE ACT",
            "ARGUMENT FOURTH PART BAD",
            "ARGUMENT MUST BE A NUMBER",
            "ARGUMENT MUST BE EVENT TAG",
            "ARGUMENT MUST BE INTEGER",
            "ARGUMENT MUST BE POSITIVE",
            "ARGUMENT MUST BE STRING",
            "ARGUMENT MUST END WITH EMPTY PARENTHESES",
            "ARGUMENT MUST END WITH NUMBER IN PARENTHESES",
            "ARGUMENT SECOND PART BAD",
            "ARGUMENT SECOND PART MUST BE GOTOPAR OR PTMEASPAR",
            "ARGUMENT THIRD PART BAD",
            "BAD ARGUMENTS",
            "BAD CHARACTER AFTER COMMAND END",
            "BAD CHARACTER AFTER KEYWORD",
            "BAD COMMAND ARGUMENTS",
            "BAD COMMAND NAME",
            "BAD DOTS",
            "BAD E NUMBER EXPONENT MUST HAVE ONE TWO OR THREE DIGITS",
            "BAD FIRST ARGUMENT",
            "BAD IJK NUMBERS",
            "BAD KEYWORD",
            "BAD NUMBER MORE THAN 16 DIGITS",
            "BAD NUMBER NO DIGITS",
            "BAD NUMBER OF THROUGHS",
            "BAD NUMBER TWO DECIMAL POINTS",
            "BAD STRING",
            "BAD TAG CHARACTER",
            "C ARGUMENT USED TWICE",
            "DIAMETER MUST BE POSITIVE",
            "DIS ARGUMENT USED TWICE",
            "DIS MUST BE FOLLOWED BY NUMBER IN PARENS",
            "ER ARGUMENT USED TWICE",
            "EVENT COMMAND MUST HAVE EVENT TAG",
            "IJK ARGUMENT USED TWICE",
            "IJK NOT FOLLOWED BY ARGIJK",
            "ILLEGAL SPACE",
            "MUST HAVE NO ARGUMENTS",
            "MUST HAVE ONE ARGUMENT",
            "MUST HAVE 4 ARGUMENTS",
            "MUST HAVE 4 OR 8 ARGUMENTS",
            "MUST HAVE 7 ARGUMENTS",
            "MUST HAVE 7 OR 14 ARGUMENTS",
            "NON EVENT COMMAND MUST NOT HAVE EVENT TAG",
            "NUMBER THROUGH MUST BE INTEGER",
            "NUMBER THROUGH MUST BE POSITIVE",
            "PHI ARGUMENT USED TWICE",
            "Q ARGUMENT USED TWICE",
            "R ARGUMENT USED TWICE",
            "SPACE MISSING AFTER TAG",
            "STEPW MUST BE POSITIVE",
            "TAG NUMBER OUT OF RANGE FOR EVENT TAG",
            "TAG NUMBER OUT OF RANGE FOR COMMAND TAG",
            "THETA OUT OF RANGE",
            "TIME ARGUMENT USED TWICE",
            "TIME MUST BE FOLLOWED BY NUMBER IN PARENS",
            "TOOL A ARGUMENT USED TWICE",
            "TOOL B ARGUMENT USED TWICE",
            "TOOL C ARGUMENT USED TWICE",
            "X ARGUMENT USED TWICE",
            "X NOT FOLLOWED BY NUMBER IN PARENS",
            "X Y Z ALL MISSING",
            "Y ARGUMENT USED TWICE",
            "Y NOT FOLLOWED BY NUMBER IN PARENS",
            "Z ARGUMENT USED TWICE",
            "Z NOT FOLLOWED BY NUMBER IN PARENS",
            "TOOL OF FOUND TOOL ARGUMENT PART MUST BE GOTOPAR, PTMEASPAR, OFFSET OR ER",
            "ARGUMENT FISRT PART MUST BE TOOL, FOUNDTOOL OR PART",
            "SECOND PART OF PART ARGUMENT MUST BE TEMPERATURE OR XPANCOEFFICIENT",
            "ARGUMENT FIRST PART MUST BE SPHERE OR TOOL",
            "ARGUMENT USED TWICE",
            "LAST CHARACTER OF INPUT HAS TO BE A CLOSING ROUND BRACKET",
            "INPUTS WITH LESS THAN NINE CHARACTERS ARE NOT VALID",
            "COMMAND REQUIRES MORE ARGUMENTS",
            "A ARGUMENT USED TWICE",
            "B ARGUMENT USED TWICE",
            "ARGUMENT MUST BE ZERO OR ONE"
        };

        // common ippCmd codes for errors
        private static int[] ippErrors =
        {
            -1,      // OK - should not be used as an error code
            509,     //  "ARGUMENT FIRST PART MUST BE TOOL OR FOUNDTOOL"
            509,     //  "ARGUMENT FOURTH PART MUST BE ACT",   
            509,     //  "ARGUMENT FOURTH PART BAD",     
            509,     //  "ARGUMENT MUST BE A NUMBER",           
            509,     //  "ARGUMENT MUST BE EVENT TAG",    
            509,     //  "ARGUMENT MUST BE INTEGER",            
            509,     //  "ARGUMENT MUST BE POSITIVE",             
            509,     //  "ARGUMENT MUST BE STRING",             
            509,     //  "ARGUMENT MUST END WITH EMPTY PARENTHESES",        
            509,     //  "ARGUMENT MUST END WITH NUMBER IN PARENTHESES",   
            509,     //  "ARGUMENT SECOND PART BAD",          
            509,     //  "ARGUMENT SECOND PART MUST BE GOTOPAR OR PTMEASPAR",     
            509,     //  "ARGUMENT THIRD PART BAD",             
            502,     //  "BAD ARGUMENTS",                       
            507,     //  "BAD CHARACTER AFTER COMMAND END",     
            502,     //  "BAD CHARACTER AFTER KEYWORD",          
            502,     //  "BAD COMMAND ARGUMENTS",              
            507,     //  "BAD COMMAND NAME",                  
            502,     //  "BAD DOTS",                             
            509,     //  "BAD E NUMBER EXPONENT MUST HAVE ONE TWO OR THREE DIGITS",
            509,     //  "BAD FIRST ARGUMENT",                  
            502,     //  "BAD IJK NUMBERS",                 
            502,     //  "BAD KEYWORD", 
            509,     //  "BAD NUMBER MORE THAN 16 DIGITS",        
            509,     //  "BAD NUMBER NO DIGITS",            
            509,     //  "BAD NUMBER OF THROUGHS",               
            509,     //  "BAD NUMBER TWO DECIMAL POINTS",       
            509,     //  "BAD STRING",                        
            1,       //  "BAD TAG CHARACTER",                 
            502,     //  "C ARGUMENT USED TWICE",                
            509,     //  "DIAMETER MUST BE POSITIVE",         
            502,     //  "DIS ARGUMENT USED TWICE",               
            509,     //  "DIS MUST BE FOLLOWED BY NUMBER IN PARENS",
            502,     //  "ER ARGUMENT USED TWICE",              
            1,       //  "EVENT COMMAND MUST HAVE EVENT TAG",   
            502,     //  "IJK ARGUMENT USED TWICE",             
            502,     //  "IJK NOT FOLLOWED BY ARGIJK",        
            502,     //  "ILLEGAL SPACE",                    
            502,     //  "MUST HAVE NO ARGUMENTS",              
            502,     //  "MUST HAVE ONE ARGUMENT",           
            502,     //  "MUST HAVE 4 ARGUMENTS",              
            502,     //  "MUST HAVE 4 OR 8 ARGUMENTS",         
            502,     //  "MUST HAVE 7 ARGUMENTS",            
            502,     //  "MUST HAVE 7 OR 14 ARGUMENTS",        
            1,       //  "NON EVENT COMMAND MUST NOT HAVE EVENT TAG",
            509,     //  "NUMBER THROUGH MUST BE INTEGER",   
            509,     //  "NUMBER THROUGH MUST BE POSITIVE",   
            502,     //  "PHI ARGUMENT USED TWICE",              
            502,     //  "Q ARGUMENT USED TWICE",               
            502,     //  "R ARGUMENT USED TWICE",               
            2,       //  "SPACE MISSING AFTER TAG",             
            509,     //  "STEPW MUST BE POSITIVE",           
            1,       //  "TAG NUMBER OUT OF RANGE FOR EVENT TAG", 
            1,       //  "TAG NUMBER OUT OF RANGE FOR COMMAND TAG",
            1007,    //  "THETA OUT OF RANGE",                  
            502,     //  "TIME ARGUMENT USED TWICE",            
            509,     //  "TIME MUST BE FOLLOWED BY NUMBER IN PARENS",
            502,     //  "TOOL A ARGUMENT USED TWICE",          
            502,     //  "TOOL B ARGUMENT USED TWICE",         
            502,     //  "TOOL C ARGUMENT USED TWICE",        
            502,     //  "X ARGUMENT USED TWICE",                
            509,     //  "X NOT FOLLOWED BY NUMBER IN PARENS",  
            502,     //  "X Y Z ALL MISSING",                
            502,     //  "Y ARGUMENT USED TWICE",                
            509,     //  "Y NOT FOLLOWED BY NUMBER IN PARENS", 
            502,     //  "Z ARGUMENT USED TWICE",                
            509,     //  "Z NOT FOLLOWED BY NUMBER IN PARENS", 
            509,     //  "TOOL OF FOUND TOOL ARGUMENT PART MUST BE GOTOPAR, PTMEASPAR, OFFSET OR ER",
            509,     //  "ARGUMENT FISRT PART MUST BE TOOL, FOUNDTOOL OR PART",
            509,     //  "SECOND PART OF PART ARGUMENT MUST BE TEMPERATURE OR XPANCOEFFICIENT",
            509,     //  "ARGUMENT FIRST PART MUST BE SPHERE OR TOOL",
            509,     //  "ARGUMENT USED TWICE",                  
            8,       //  "LAST CHARACTER OF INPUT HAS TO BE A CLOSING ROUND BRACKET",
            8,       //  "INPUTS WITH LESS THAN NINE CHARACTERS ARE NOT VALID",   
            502,     //  "COMMAND REQUIRES MORE ARGUMENTS",   
            502,     //  "A ARGUMENT USED TWICE",   
            502,     //  "B ARGUMENT USED TWICE",   
            509      //  "ARGUMENT MUST BE ZERO OR ONE"   
        };

        private Dictionary<commandNameType, MakeCommandDelegate> makers = new Dictionary<commandNameType, MakeCommandDelegate>();

        public event Action<string, string> o_Unloaded;
        public event Action<Transaction> o_Parse;
        public event Action<string> o_Unparse;
        public event Action<string> o_Error;

        /// <summary>
        /// initialize some stuff as instance data
        /// </summary>
        public CommandParser()
        {
            ResetValues();

            // This should really happen in the main entry, but for testing purposes we should have it here
            if (Vallerix.Cmm.Server.Interface.EnumCollection.keyWords.Count == 0)
            {
                // The keyword table is shared and filled only while it is empty; parseKeyword's
                // default branch depends on it.
                Vallerix.Cmm.Server.Interface.EnumCollection.FillKeywordDict();
            }
        }    // CommandParser ()
        
        /// <summary>
        /// called after each command parse
        /// </summary>
        private void ResetValues()
        {
            // All parse state lives in instance fields and is rebuilt after every parse, so one
            // instance must finish a line before starting the next. A fresh zero-filled 65536-byte
            // buffer also restores the zero bytes after the input.
            argCount = 0;       // number of user arguments
            argSize = CommandParser.INITARGS;
            argDoubles = new double[argSize];
            // An Item1 of -1 marks a slot with no keyword; parseKeyword tests for it.
            Tuple<int, System.Type> t = Tuple.Create(-1, typeof(wrongType));
            argKeywords = new Tuple<int, System.Type>[argSize];
            for (int i = 0; i < argSize; i++)
            {
                argKeywords[i] = t;
            }
            argTypes = new argItemType[argSize];
            argStrings = new string[argSize];

            arrayIndex = 0;
            // Zero-filled and longer than the input, so the lookahead reads in parseCmdArguments,
            // parseNumber and parseString land on a zero byte after the input. That zero byte ends
            // digit scans and stops an unterminated string.
            inputArray = new byte[65536];
            inputLength = 0;
        }    // resetValues ();

        ~CommandParser()
        {
            argDoubles = null;
            argKeywords = null;
            argStrings = null;
            argTypes = null;
            inputArray = null;
        }

        public void i_Load(string context)
        {
        }

        public void i_Unload()
        {
        }

        /// <summary>
        /// parses a command line and hands the resulting transaction on
        /// </summary>
        /// <param name="line">The command line to decode</param>
        public void i_Parse(string line)
        {
            // Nothing is parsed for a null line or when no handler is attached to o_Parse.
            if (line != null && o_Parse != null)
            {
                Transaction transaction = parseCommand(line);
                o_Parse(transaction);
            }
        }

        /// <summary>
        /// turns a response into its text form and hands it on
        /// </summary>
        /// <param name="r">The response to write</param>
        public void i_Unparse(Response r)
        {
            if (o_Unparse != null)
            {
                string responseString = r.getResponseString();
                o_Unparse(responseString);
            }
        }

        /// <summary>
        /// answers the human readable error string
        /// </summary>
        /// <returns>
        /// en clair message
        /// </returns>
        private string getErrorMessageString()
        {
            string s;
            // commandName is still empty when the error came before the name was read, including
            // when Substring threw. After a failed type lookup it holds the attempted name.
            if (commandName != string.Empty)
                s =
                    string.Format("{0}: {1}",
                        commandName,
                        errorStrings[(int)errorCode]);
            else
                s = string.Format("{0}", errorStrings[(int)errorCode]);

            return s;
        }    // getErrorMessageString ()

        private int getIppErr(int code)
        {
            return ippErrors[code];
        }

        private byte[] inputArray;
        private int inputLength;
        private bool isEvent;
        private double[] argDoubles;
        private Tuple<int, System.Type>[] argKeywords;
        private string[] argStrings;
        private Vallerix.Cmm.Server.Interface.argItemType[] argTypes;
        private int argSize;            // this is the extent of the arrays
        private int argCount;           // number of arguments to the command
        private int arrayIndex;         // our current position in the array
        private int tag;
        private string commandName;
        private parserCmdErrorId errorCode;
        private delegate Command MakeCommandDelegate();

        /// <summary>
        /// Turns a command string into a transaction. If the string is not valid
        /// the transaction holds the error responses.
        /// </summary>
        /// <param name="input">The command line to decode</param>
        private Transaction parseCommand(string input)
        {
            Transaction retVal; // transaction to hold ack and complete

            // first create the command
            Command command = null;

            inputLength = input.Length;
            errorCode = parserCmdErrorId.OK;
            // Nine characters is the shortest form accepted: a five-character tag, a space, a
            // one-letter name and "()".
            if (inputLength < 9)
            {
                errorCode = parserCmdErrorId.SHORT_INPUT;
            }
            else
            {
                // A trailing CR, LF or blank after the final ')' fails here, so line endings must
                // be stripped before parsing.
                if (input[input.Length - 1] != ')')
                {
                    Console.WriteLine("input: " + input);
                    errorCode = parserCmdErrorId.LAST_CHAR_NOT_BRACKET;
                }
            }
            byte[] barray = Encoding.ASCII.GetBytes(input);
            // The buffer must stay at least one byte longer than the input so a zero byte follows
            // it; a 65536-character line gets a 65537-byte buffer.
            if (input.Length >= inputArray.Length)   // keep at least one terminating zero byte behind the input
            {
                inputArray = new byte[input.Length + 1];
            }
            barray.CopyTo(inputArray, 0);
            commandName = "";
            tag = 0;
            // isEvent starts true, so when the tag is rejected or never read the error reply
            // carries the event tag type with tag number 0.
            isEvent = true;
            // The tag must be checked before unSpaceInputArray, which assumes the tag and its
            // space fill positions 0 to 5 and compacts from 6.
            if (errorCode == parserCmdErrorId.OK) // see if the tag has a legal format
                parseTag();


            if (errorCode == 0)
                unSpaceInputArray();                     // get rid of the extra spaces

            if (errorCode == parserCmdErrorId.OK)           // create the command object from its name          
            {
                try
                {
                    // command Name starts at the 7th character of the input
                    commandName = input.Substring(6, input.IndexOf('(') - 6);

                    // A name without a matching Command type gives null here, or the constructor
                    // or cast fails; all of these are caught below as BAD_COMMAND_NAME. The type
                    // needs a constructor taking the tag number.
                    Type t = Type.GetType("Vallerix.Cmm.Server.Interface." + commandName + "Command, Vallerix.Cmm.Server.Interface");
                    command = (Command)Activator.CreateInstance(t, tag);
                    // This position is found in the original string but used on the compacted
                    // buffer. The two agree up to the first '(' because unSpaceInputArray rejects
                    // a blank before a name character, and a blank just before '(' stays in
                    // commandName, so the type lookup above fails.
                    arrayIndex = input.IndexOf('(') + 1;
                }
                catch (Exception e)
                {
                    Console.WriteLine(e.Message);
                    errorCode = parserCmdErrorId.BAD_COMMAND_NAME;
                }
            }

            if (errorCode == parserCmdErrorId.OK)
                parseCmdArguments();

            if (errorCode == parserCmdErrorId.OK)
            {
                // After the closing ')' only blanks, CR or LF may follow. "00001 Foo()X()" fails
                // here because the argument scan stops at the first top-level ')'.
                for (int i = arrayIndex; i < inputLength; i++)
                {
                    if (
                            (inputArray[i] != ' ') &&
                            (inputArray[i] != '\n') &&
                            (inputArray[i] != '\r')
                        )
                    {
                        errorCode = parserCmdErrorId.BAD_CHARACTER_AFTER_COMMAND_END;
                    }
                }
            }
            if (errorCode == parserCmdErrorId.OK)
            {
                // These four names need an E tag, and every other command needs a numeric one.
                // This check runs before CheckArguments, so a tag mismatch is reported first.
                if (((commandName == "AbortE") ||
                    (commandName == "GetErrStatusE") ||
                     (commandName == "GetPropE") ||
                     (commandName == "OnMoveReportE")))
                {
                    if (isEvent != true)
                        errorCode = parserCmdErrorId.EVENT_COMMAND_MUST_HAVE_EVENT_TAG;
                }
                else if (isEvent)
                {
                    errorCode = parserCmdErrorId.NON_EVENT_COMMAND_MUST_NOT_HAVE_EVENT_TAG;
                }
            }
            if (errorCode == parserCmdErrorId.OK)
            {
                // A nonzero result is cast straight to parserCmdErrorId and then used as an index
                // into errorStrings and ippErrors, so CheckArguments must return 0 for success or
                // a value inside this enum.
                errorCode = (parserCmdErrorId)command.CheckArguments(argCount, argDoubles, argKeywords, argSize, argStrings, argTypes);
            }

            retVal = new Transaction(command);
            if (errorCode != parserCmdErrorId.OK) // if we have an error - create an ackResponse and an errorResponse and add it to the transaction
            {
                // A failed parse always replaces the command with an Undefined one built from
                // whatever tag was read, so the server never runs a partly parsed command.
                command = new Command(tag, (isEvent ? tagIdType.EventTag : tagIdType.CommandTag), commandNameType.Null);
                retVal = new Transaction(command);
                // Ack and complete need a real tag, so with tag number 0 only the error reply is
                // queued. Replies are queued in the order ack, error, complete.
                if (command.getTag().getTagNumber() != 0)
                {
                    Response ackResponse = new AckResponse(command.getTag().getTagNumber(), command.getTag().getTagType());
                    retVal.Responses.Enqueue(ackResponse);
                }
                string strErrorMessage = getErrorMessageString();
                string strErrMsg = string.Format("{0} : {1}", command.getCommandName(), strErrorMessage);
                // The protocol code comes from ippErrors at the same index as the message text.
                Response errorResponse = new ErrorResponse(command.getTag().getTagNumber(), command.getTag().getTagType(), (errorNameType)getIppErr((int)errorCode), strErrMsg);
                retVal.Responses.Enqueue(errorResponse);
                if (command.getTag().getTagNumber() != 0)
                {
                    Response completeResponse = new CompleteResponse(command.getTag().getTagNumber(), command.getTag().getTagType());
                    retVal.Responses.Enqueue(completeResponse);
                }
                retVal.State = TransactionState.COMPLETE;
            }

            // prepare for the next parse call
            ResetValues();
            return retVal;
        }

        /// <summary>
        /// A tag is 'E' plus four digits (event, 1 to 9999) or five digits (command, 1 to 99999),
        /// followed by one space. "E0042 " gives event tag 42; "E0000" and "00000" are out of
        /// range. Reading positions 0 to 5 stays inside the input because it has at least nine
        /// characters.
        /// </summary>
        private void parseTag()
        {
            errorCode = parserCmdErrorId.OK;
            for (int i = 1; i < 5; i++)
            {
                if (inputArray[i] < (byte)'0' || inputArray[i] > (byte)'9')
                {
                    errorCode = parserCmdErrorId.BAD_TAG_CHARACTER;
                    return;
                }
            }
            if (inputArray[5] != ' ')
            {
                errorCode = parserCmdErrorId.SPACE_MISSING_AFTER_TAG;
                return;
            }

            if (inputArray[0] == (byte)'E')
            {
                isEvent = true;
                // Positions 1 to 4 are already known to be digits, so Int32.Parse cannot fail or
                // overflow here or below.
                tag = Int32.Parse(Encoding.ASCII.GetString(inputArray, 1, 4));
                if (tag == 0)
                {
                    errorCode = parserCmdErrorId.TAG_NUMBER_OUT_OF_RANGE_FOR_EVENT_TAG;
                    return;
                }
            }
            else
            {
                if ((inputArray[0] >= (byte)'0') && (inputArray[0] <= (byte)'9'))
                {
                    isEvent = false;
                    tag = Int32.Parse(Encoding.ASCII.GetString(inputArray, 0, 5));
                    if (tag == 0)
                    {
                        errorCode = parserCmdErrorId.TAG_NUMBER_OUT_OF_RANGE_FOR_COMMAND_TAG;
                        return;
                    }
                }
                else
                {
                    errorCode = parserCmdErrorId.BAD_TAG_CHARACTER;
                }
            }

        }    // parseTag ();

        /// <summary>
        /// Doubles all four argument arrays together so each stays argSize long, keeping the first
        /// argSize entries. New argKeywords slots are null rather than the (-1, wrongType) filler
        /// from ResetValues.
        /// </summary>
        private void setArraysBigger()
        {
            double[] argDoublesBig = this.argDoubles;
            Tuple<int, System.Type>[] argKeywordsBig = this.argKeywords;
            string[] argStringsBig = this.argStrings;
            argItemType[] argTypesBig = this.argTypes;

            this.argDoubles = new double[2 * argSize];
            this.argKeywords = new Tuple<int, System.Type>[2 * argSize];
            this.argStrings = new string[2 * argSize];
            this.argTypes = new argItemType[2 * argSize];
            for (int i = 0; i < argSize; i++)
            {
                this.argDoubles[i] = argDoublesBig[i];
                this.argKeywords[i] = argKeywordsBig[i];
                this.argTypes[i] = argTypesBig[i];
                this.argStrings[i] = argStringsBig[i];
            }
            argDoublesBig = null;
            argKeywordsBig = null;
            argStringsBig = null;
            argTypesBig = null;
            this.argSize *= 2;
        }

        /// <summary>
        /// Scans from just after the command's '(' and records one item per token: commas, dots
        /// before a capital letter, parentheses, strings, numbers and keywords each take a slot, so
        /// "X(1),Y(2)" becomes nine items. Each branch leaves arrayIndex on its token's last byte,
        /// and the shared increment moves past it. The ')' closing the command at level 0 is not
        /// recorded.
        /// </summary>
        private void parseCmdArguments()
        {
            byte ch, ch1;
            int parenLevel = 0;

            argCount = 0;
            while (arrayIndex < inputLength)
            {
                ch = inputArray[arrayIndex];

                if ((ch == ')') && (parenLevel == 0))
                    break;

                if (argCount == argSize)     // grow the arrays when they are full
                {
                    setArraysBigger();
                }
                // At the end of the input this reads the zero byte kept after it.
                ch1 = inputArray[arrayIndex + 1];

                if (ch == ',')
                {
                    argTypes[argCount] =
                    argItemType.ARGCOMMA;
                }
                else if ((ch == 46) && (ch1 > CommandParser.INITARGS) && ch1 < 91)
                {   // a start-of-argument dot followed by a capital letter
                    argTypes[argCount] =
                        argItemType.ARGDOT; // mode
                }
                else if (ch == '(')
                {
                    parenLevel++;
                    argTypes[argCount] =
                        argItemType.ARGPARENOPN; // left paren
                }
                else if (ch == ')')
                {
                    parenLevel--;
                    argTypes[argCount] =
                        argItemType.ARGPARENCLS; // right paren
                }
                else if (ch == '"')
                {
                    parseString();
                }
                else if ((ch == '-') || (ch == '+') || (ch == '.') || ((ch > '/') && (ch < ':')))
                {
                    parseNumber(ref argDoubles[argCount]);

                    argTypes[argCount] =
                    argItemType.ARGDOUBLE;
                }
                else if (((ch >= 'A') && (ch <= 'Z')) || ((ch >= 'a') && (ch <= 'z')))
                {
                    parseKeyword();
                }
                else
                {
                    errorCode = parserCmdErrorId.BAD_COMMAND_ARGUMENTS;
                }

                if (errorCode != parserCmdErrorId.OK)
                    break;
                arrayIndex++;
                argCount++;
            }

            // Steps over the closing ')' so the trailing-character check starts after it. This
            // also runs after an error or when the input ran out.
            arrayIndex++;            // this is for the next parser (that should be the terminator in this case)
        }

        private void parseKeyword()
        {
            int i;
            int keySize = 0;
            argKeywords[argCount] = Tuple.Create<int, Type>(-1, typeof(Enum));

            string s = Encoding.ASCII.GetString(inputArray, arrayIndex, inputLength - arrayIndex);

            #region wildcard?
            // Checks the whole rest of the line, not only this keyword: every ')' except the last
            // character must be followed by ')' or ','. "X(1),Y(2))" passes; "X(1)Y(2))" fails.
            for (i = 0; i < s.Length - 1; i++)
            {
                // if the character is a ')' and we do not have an right paren or we don't have a comma
                if ((s[i] == ')') && (s[i + 1] != ')' && s[i + 1] != ','))
                {
                    errorCode = parserCmdErrorId.BAD_KEYWORD;
                    return;
                }
            }
            #endregion

            // These commands accept any word as their keyword, taken up to the first '(', '.' or
            // ')' (ControllerSend's controller line up to '(', ')' or ',', so "P175=12.5" stays
            // whole). It is stored as text, with otherKeyType and INITARGS as Item1.
            switch (commandName)
            {
                // kernelCommands can have any key word as the argument, generic object, or new object identifiers. 
                case "GetProp":
                case "GetPropE":
                case "SetProp":
                case "EnumProp":
                case "EnumAllProp":
                case "CreateTool":
                case "CreateModule":
                case "CreateJoint":
                case "ControllerSend":
                case "ControllerSendQuery":
                case "ControllerSendAssignment":
                    string[] arg = commandName == "ControllerSend" ? s.Split('(', ')', ',') : s.Split('(', '.', ')');
                    if (arg[0] == "Configuration")
                    {
                        argKeywords[argCount] =
                            Tuple.Create<int, Type>(INITARGS, typeof(otherKeyType));
                        argStrings[argCount] = "Configuration";
                        keySize = "Configuration".Length - 1;
                    }
                    else if (arg[0] == "FoundTool")
                    {
                        argKeywords[argCount] =
                            Tuple.Create<int, Type>(INITARGS, typeof(otherKeyType));
                        argStrings[argCount] = "FoundTool";
                        keySize = "FoundTool".Length - 1;
                    }
                    else if (arg[0] == "Tool")
                    {
                        argKeywords[argCount] =
                            Tuple.Create<int, Type>(INITARGS, typeof(otherKeyType));
                        argStrings[argCount] = "Tool";
                        keySize = "Tool".Length - 1;
                    }
                    else
                    {
                        argKeywords[argCount] =
                            Tuple.Create<int, Type>(INITARGS, typeof(otherKeyType));
                        if (arg.Length > 0)
                        {
                            argStrings[argCount] = arg[0];
                            keySize = arg[0].Length - 1;
                        }
                    }
                    break;
                default:
                    string keyString;
                    // Other commands also split at ',' and look the word up in the keyword table
                    // filled by the constructor; a word not found leaves Item1 at -1, giving
                    // BAD_KEYWORD.
                    keyString = s.Split('(', '.', ')', ',')[0];
                    // handle the special cases.  eventtags can    
                    // only exist in the generic form: Ennnn
                    if (
                        (keyString[0] == 'E') &&
                        (keyString.Length == 5) &&
                        (int.TryParse(keyString.Substring(1), out int evNumber))
                    )
                    {
                        // Five characters starting with 'E' whose rest parses as an integer form
                        // an event tag argument: "E0007" stores 7. Zero or less, as in "E0000" or
                        // "E-001", is out of range.
                        if (evNumber <= 0)
                        {
                            errorCode = parserCmdErrorId.TAG_NUMBER_OUT_OF_RANGE_FOR_EVENT_TAG;
                            return;
                        }

                        // 37 marks an event-tag item, which the end processing turns into
                        // ARGEVENT. Adding 4 puts arrayIndex on the tag's last digit.
                        argKeywords[argCount] =
                            Tuple.Create<int, Type>(37, typeof(otherKeyType));
                        argDoubles[argCount] = evNumber;
                        arrayIndex += 4;
                        keySize = 0;
                    }
                    else if ((keyString.Length > 0) && Vallerix.Cmm.Server.Interface.EnumCollection.keyWords.TryGetValue(keyString, out Tuple<int, Type> tup))
                    {
                        argKeywords[argCount] = tup;
                        keySize = keyString.Length - 1;
                    }
                    break;
            }
            #region end processing
            // keySize is the word length minus one, so arrayIndex lands on the keyword's last
            // character; "Tool" moves it by 3. The next byte must be '.', ',', '(' or ')'.
            if (argKeywords[argCount].Item1 != -1)
            {
                arrayIndex += keySize;
                if (
                    inputArray[arrayIndex + 1] == 46 ||
                    inputArray[arrayIndex + 1] == 44 ||
                    inputArray[arrayIndex + 1] == 40 ||
                    inputArray[arrayIndex + 1] == 41)
                {
                    argTypes[argCount] =
                        ((argKeywords[argCount].Item1 == 37) ?
                             argItemType.ARGETAG :
                             argItemType.ARGKEYWORD
                        );
                }
                else
                    errorCode = parserCmdErrorId.BAD_CHARACTER_AFTER_KEYWORD;
                return;
            }
            else
            {
                errorCode = parserCmdErrorId.BAD_KEYWORD;
                return;
            }
            #endregion
        }


        /// <summary>
        /// Accepts an optional sign, digits with at most one '.', and an optional 'E' or 'e'
        /// exponent with an optional sign and one to three digits. "-12.5e+003" passes; "1.2.3",
        /// "-.", "1e" and "1e1234" fail. At most 16 digits may come before the exponent, the dot
        /// not counted, so "1234567890.123456" passes. On success arrayIndex is left on the last
        /// character; on error store is not written.
        /// </summary>
        private void parseNumber(ref double store)
        {
            int dsize = 0;
            int ddsize = 0;

            if ((inputArray[arrayIndex] == '-') ||
                (inputArray[arrayIndex] == '+')
                )
                dsize = 1;
            int startptr = arrayIndex + dsize;
            int endptr = startptr;

            while ((errorCode == parserCmdErrorId.OK) && ((inputArray[endptr] == '.') || ((inputArray[endptr] > '/') && (inputArray[endptr] < ':'))))
            {
                if ((inputArray[endptr] == '.'))
                {
                    if (ddsize == 0)
                        ddsize = 1;
                    else
                        errorCode = parserCmdErrorId.BAD_NUMBER_TWO_DECIMAL_POINTS;
                }
                endptr++;
            }
            if (errorCode == parserCmdErrorId.OK)
            {
                if ((arrayIndex + dsize + ddsize) == endptr)
                    errorCode = parserCmdErrorId.BAD_NUMBER_NO_DIGITS;
            }
            if (errorCode == parserCmdErrorId.OK)
            {
                if ((endptr - (arrayIndex + dsize + ddsize)) > 16)
                    errorCode = parserCmdErrorId.BAD_NUMBER_MORE_THAN_16_DIGITS;
            }
            if (errorCode == parserCmdErrorId.OK)
            {
                if (((inputArray[endptr]) == 'E') || ((inputArray[endptr]) == 'e'))
                {
                    endptr++;
                    if ((inputArray[endptr] == '+') || (inputArray[endptr] == '-'))
                        endptr++;
                    int groupCount = 0;
                    while ((inputArray[endptr] > '/') && (inputArray[endptr] < ':'))
                    {
                        endptr++;
                        groupCount++;
                    }
                    if ((groupCount < 1) || (groupCount > 3))
                        errorCode = parserCmdErrorId.BAD_E_NUMBER_EXPONENT_MUST_HAVE_ONE_TWO_OR_THREE_DIGITS;
                }
            }

            if (errorCode == parserCmdErrorId.OK)
            {
                // The invariant culture keeps '.' as the decimal separator whatever the server's
                // locale.
                store = double.Parse(Encoding.ASCII.GetString(inputArray, arrayIndex, endptr - arrayIndex), NumberFormatInfo.InvariantInfo);
                arrayIndex = endptr - 1;
            }
        }    // parseNumber ();

        /// <summary>
        /// Enters on the opening quote and leaves arrayIndex on the closing one. Only bytes 32 to
        /// 126 may appear inside, with no escape for a quote. An empty "" is rejected, and a
        /// missing closing quote runs into the zero byte after the input and gives BAD_STRING.
        /// </summary>
        private void parseString()
        {
            arrayIndex++;
            int startIndex = arrayIndex;
            byte ch;
            while ((ch = inputArray[arrayIndex]) != '"')
            {
                if ((ch < 32) || (ch > 126))
                {
                    errorCode = parserCmdErrorId.BAD_STRING;
                    break;
                }
                arrayIndex++;
            }
            if (startIndex == arrayIndex)
            {
                errorCode = parserCmdErrorId.BAD_STRING;
            }
            if (errorCode == parserCmdErrorId.OK)
            {
                argStrings[argCount] = Encoding.ASCII.GetString(inputArray, startIndex, arrayIndex - startIndex);
                argTypes[argCount] = argItemType.ARGSTRING;
            }
        }    // parseString ();

        /// <summary>
        /// Removes blanks outside quotes in place from position 6 and shortens inputLength by their
        /// count. A blank may only sit next to '(', ')' or ','; one between two other characters
        /// gives ILLEGAL_SPACE. "Foo( 1 , 2 )" becomes "Foo(1,2)", while "Foo(A B)" fails. Blanks
        /// inside quotes are kept, and only ' ' counts as a blank, so a tab is left in place.
        /// </summary>
        private void unSpaceInputArray()
        {
            byte ch;
            int outIndex;
            int blanks = 0;

            bool isWhiteBeforeChar,
                inQuote, dontCare;

            // skip the tag
            isWhiteBeforeChar = inQuote = dontCare = false;
            for (outIndex = 6; outIndex < inputLength; outIndex++) // 6 = length of the tag and its space
            {
                ch = inputArray[outIndex];
                if (!inQuote)
                {
                    if (ch == ' ')
                    {
                        blanks++;
                        // After '(', ')' or ',' dontCare is set, so blanks that follow them are
                        // not treated as a blank before a character.
                        if (!dontCare)
                        {
                            isWhiteBeforeChar = true;
                        }
                        continue;
                    }
                    else if (isWhiteBeforeChar)
                    {
                        if (ch == '(' || ch == ')' || ch == ',')
                        {
                            isWhiteBeforeChar = false;
                            dontCare = true;
                        }
                        else
                        {
                            errorCode = parserCmdErrorId.ILLEGAL_SPACE;
                            break;
                        }
                    }
                    else if (ch == '(' || ch == ')' || ch == ',')
                    {
                        dontCare = true;
                    }
                    else
                    {
                        dontCare = false;
                        if (ch == '"')
                            inQuote = true;
                    }
                }
                else
                {
                    if (ch == '"')
                        inQuote = false;
                }

                // Each kept byte shifts left by the number of blanks seen so far, so the write
                // position never passes the read position.
                inputArray[outIndex - blanks] = ch;
            }
            inputLength -= blanks;
        }
    }
}
