using CommunityToolkit.Mvvm.Messaging.Messages;
using SiMon_Common.Interfaces;
using System.Collections.Generic;
using SiMon_Classes;

namespace SiMon_Common.Messages
{
    //This message is a request message which will open a window to change multiple datakonfigs at once.
    // The message will hold a deepcopy of all the selected datakonfigs in it, and will send back a similiar
    // list if the users confirms the changes. Then the caller can decide, if the datakonfigs should be changed
    // in the current / remote workspace cache
    public class OpenChangeDataKonfigValueWindowMessage(
        SiMon_Classes.clsCacheBase cache, List<clsDataKonfig> dataKonfigs
    ) : RequestMessage<OpenChangeDataKonfigValueWindowMessageResult>, IMessage
    {
        public SiMon_Classes.clsCacheBase Cache { get; } = cache;
        /// <summary>
        /// This is the same list instance the sender passed in, so the window sees any later change
        /// the sender makes to it.
        /// </summary>
        public List<clsDataKonfig> DataKonfigs { get; } = dataKonfigs;
    }

    //This message is a request message which will open a window to change multiple datakonfigs at once.
    // The message will hold a deepcopy of all the selected datakonfigs in it, and will send back a similiar
    // list if the users confirms the changes. Then the caller can decide, if the datakonfigs should be changed
    // in the current / remote workspace cache
    public class OpenChangeDataKonfigPropertyWindowMessage(
        SiMon_Classes.clsCacheBase cache, List<clsDataKonfig> dataKonfigs
    ) : RequestMessage<OpenChangeDataKonfigPropertyWindowMessageResult>, IMessage
    {
        public SiMon_Classes.clsCacheBase Cache { get; } = cache;
        public List<clsDataKonfig> DataKonfigs { get; } = dataKonfigs;
    }

    //Message used to pass on the result of the change value window.
    public class OpenChangeDataKonfigValueWindowResultReadyMessage : IMessage
    {        
        public OpenChangeDataKonfigValueWindowMessageResult Result { get; }

        /// <summary>
        /// Wraps a value-window result, including a cancelled one, as a plain IMessage.
        /// </summary>
        public OpenChangeDataKonfigValueWindowResultReadyMessage(
            SiMon_Common.Messages.OpenChangeDataKonfigValueWindowMessageResult result
        )
            : base()
            => Result = result;
    }
    
    //This is the result sent back.
    public class OpenChangeDataKonfigValueWindowMessageResult
    {
        /// <summary>
        /// Used only by CancelledResult, so a cancelled result still carries an empty list rather
        /// than null.
        /// </summary>
        private OpenChangeDataKonfigValueWindowMessageResult()
        {
            DataKonfigs = new List<clsDataKonfig>();
        }

        /// <summary>
        /// Builds a new instance on each access. Cancelled can only become true through this
        /// property.
        /// </summary>
        public static OpenChangeDataKonfigValueWindowMessageResult 
            CancelledResult => new OpenChangeDataKonfigValueWindowMessageResult() { Cancelled = true };

        public OpenChangeDataKonfigValueWindowMessageResult(
            List<clsDataKonfig> dataKonfigs, object value, bool pushImmediately
        ) : base()
        {
            DataKonfigs = dataKonfigs;
            Value = value;
            // PushImmediately is passed through unchanged. A cancelled result always has it false.
            PushImmediately = pushImmediately;
        }

        public bool Cancelled { get; private set; } = false;
        public List<clsDataKonfig> DataKonfigs { get; }
        /// <summary>
        /// Null when Cancelled is true, because the cancelling path never sets it.
        /// </summary>
        public object Value { get; }
        public bool PushImmediately { get; }
    }

    //This is the result sent back.
    public class OpenChangeDataKonfigPropertyWindowMessageResult
    {
        /// <summary>
        /// Same pattern as the value result: a cancelled result gets an empty list, and Value stays
        /// null.
        /// </summary>
        private OpenChangeDataKonfigPropertyWindowMessageResult()
        {
            DataKonfigs = new List<clsDataKonfig>();
        }

        public static OpenChangeDataKonfigPropertyWindowMessageResult
            CancelledResult => new OpenChangeDataKonfigPropertyWindowMessageResult() { Cancelled = true };

        public OpenChangeDataKonfigPropertyWindowMessageResult(
            List<clsDataKonfig> dataKonfigs, object value, bool pushImmediately
        ) : base()
        {
            DataKonfigs = dataKonfigs;
            Value = value;
            PushImmediately = pushImmediately;
        }

        public bool Cancelled { get; private set; } = false;
        public List<clsDataKonfig> DataKonfigs { get; }
        public object Value { get; }
        public bool PushImmediately { get; }
    }
}
