namespace MyApp.Interfaces {
    // Desription: 
    //      Interface to translates between different language contexts.
    //      It takes label or comment fom the application and translates it to another language stored in the .lay labels.
    //      The interface is useful for exmaple for StdOut handling in headless mode or Loofing functions messages.

    public interface ITranslator {
        // Description:
        //      This function takes a language key as input paramiter and return a string with translates the label or comment.
        //          The label/comment is read from the .LAY file which has a configured label/comment in the approptate language.
        //          The language can be configured via th eSRVLAY command.

        // Parameters:
        //      1. id       LAY label key to be used.
        string GetLBL(string id);
        /// <summary>
        /// Same lookup as GetLBL, but reads the comment stored for the key instead of the label.
        /// </summary>
        string GetCOM(string id);

        // Return:
        //      True            Translator interface ready to convert to labels/comments supplied by the MM loggers.
        //      False           Translator interface not set and our tool woll just print Labels/coments without any translations.
        bool IsSet();

    }
}
