/*
 * Base for parsed ASAP2 sections built from a flat list of words. The word-list constructor first
 * cuts out each /begin NAME ... /end NAME block and turns it into a subsection through
 * SectionHelper.ProcessWords. It then splits what remains at each keyword into further
 * subsections, and the words before the first keyword stay in _unprocessed_items. Derived classes
 * take their positional parameters from the front of that list with ProcessParams and find child
 * sections by type with GetParam and GetList.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using ASAP2Lib.Sections;

namespace ASAP2Lib
{
    public interface ISectionBase
    {
        KeyWords.Value KeyWordValue { get; set; }
    }
    public class SectionBase : IEquatable<SectionBase>, ISectionBase
    {

        #region Variables
        public KeyWords.Value KeyWordValue { get; set; }
        public List<string> Params { get; set; }
        public string Ident
        {
            get
            {
                return Params.Count > 0 ? Params[0] : "";
            }
        }
        public SectionBaseCollection SubSections { get; set; }
        /// <summary>
        /// Words left over after subsection parsing, that is, those before the first keyword;
        /// ProcessParams consumes them from the front.
        /// </summary>
        protected List<string> _unprocessed_items;


        #endregion Variables

        #region Virtuals

        /// <summary>
        /// Called from the base constructor, so an override runs before the derived constructor
        /// body and cannot rely on fields that body sets; returning true leaves the subsections and
        /// leftover words empty.
        /// </summary>
        public virtual bool SkipParams()
        {
            return false;
        }

        #endregion Virtuals

        #region Constructor

        public SectionBase(KeyWords.Value key_word_value)
        {
            this.KeyWordValue = key_word_value;
            Params = new List<string>();
            SubSections = new SectionBaseCollection();
            _unprocessed_items = new List<string>();
        }
        public SectionBase(KeyWords.Value key_word_value, List<string> words)
        {
            this.KeyWordValue = key_word_value;
            Params = new List<string>();

            if (SkipParams())
            {
                SubSections = new SectionBaseCollection();
                _unprocessed_items = new List<string>();
            }
            else
            {

                // Delimited blocks are cut out of words first, so keywords inside them are not
                // picked up again by the flat keyword scan that follows.
                SubSections = _parse_delimited_sub_sections(ref words);

                _unprocessed_items = new List<string>(words);
                SubSections.AddRange(_parse_sub_sections(ref _unprocessed_items));
            }
        }
        /// <summary>
        /// Example: words [p1, p2, K1, x, K2], where K1 and K2 are keywords, give a K1 section with
        /// [x] and a K2 section with [], and the list is trimmed to [p1, p2]; a list with no
        /// keyword is left unchanged.
        /// </summary>
        private static SectionBaseCollection _parse_sub_sections(ref List<string> _unprocessed_items)
        {
            SectionBaseCollection result = new SectionBaseCollection();


            KeyWords.Value current_processor = KeyWords.Value.__NOT_VALID__;

            var subsection_params = new List<string>();
            int last_processed_item = -1;

            for (int i = 0; i < _unprocessed_items.Count; i++)
            {
                KeyWords.Value new_processor = KeyWords.GetValue(_unprocessed_items[i]);

                if (new_processor != KeyWords.Value.__NOT_VALID__)
                {
                    if (current_processor != KeyWords.Value.__NOT_VALID__)
                    {
                        ISectionBase p = SectionHelper.ProcessWords(current_processor, subsection_params);

                        result.Add(p);
                    }
                    else
                        last_processed_item = i;

                    current_processor = new_processor;
                    subsection_params.Clear();

                    continue;
                }
                
                subsection_params.Add(_unprocessed_items[i]);

            }

            if (current_processor != KeyWords.Value.__NOT_VALID__)
            {
                ISectionBase p = SectionHelper.ProcessWords(current_processor, subsection_params);

                result.Add(p);
            }


            if (last_processed_item >= 0)
                _unprocessed_items.RemoveRange(last_processed_item, _unprocessed_items.Count - last_processed_item);

            return result;
        }
        /// <summary>
        /// A block is /begin NAME, its content, then the first later NAME that is preceded by /end.
        /// Example: [/begin, M, a, b, /end, M, c] passes [a, b] to the factory for M and leaves
        /// [c], and the search restarts at the same position because the list has shrunk. Blocks
        /// nested in the content are parsed by the subsection's own constructor.
        /// </summary>
        public static SectionBaseCollection _parse_delimited_sub_sections(ref List<string> words)
        {
            SectionBaseCollection result = new SectionBaseCollection();

            int pos;
            for (pos = words.IndexOf("/begin"); pos != -1; pos = words.IndexOf("/begin", pos))
            {
                int sp_pos = pos + 1;

                string begin_section = words[sp_pos];
                KeyWords.Value v = KeyWords.GetValue(begin_section);
                int e_pos = 0, s_pos = sp_pos + 1;

                bool found = false;
                while (!found && sp_pos != -1)
                {
                    sp_pos = words.IndexOf(begin_section, sp_pos + 1);
                    if (sp_pos != -1)
                    {
                        e_pos = sp_pos - 1;
                        if (words[e_pos] == "/end")
                        {
                            found = true;             
                        }
                    }
                }

                if (!found)
                    throw new Exception("Error: incomplete section");

                int count = e_pos - s_pos;

                ISectionBase s = SectionHelper.ProcessWords(v, words.Skip(s_pos).Take(count).ToList());
                result.Add(s);

                count = sp_pos - pos + 1;
                words.RemoveRange(pos, count);
            }
            return result;
        }
        #endregion Constructor

        /// <summary>
        /// Processing parameter list
        /// </summary>
        /// <typeparam name="T">Type of parameter</typeparam>
        protected void ProcessParams<T>()
        {
            // The number of members in enum T is the number of positional parameters, e.g. a
            // three-member enum moves the first three leftover words into Params; fewer words
            // throw.
            this.Params.Clear();

            int count = Enum.GetValues(typeof(T)).Length;

            if (_unprocessed_items.Count < count)
                throw new Exception("too less items present in unprocessed items");

            Params.AddRange(_unprocessed_items.GetRange(0, count));
            _unprocessed_items.RemoveRange(0, count);
        }

        /// <summary>
        /// Returns the first subsection whose keyword name equals KeyWords.GetString&lt;T&gt;(), or
        /// default(T) when none matches; a blank ident matches any such subsection, otherwise its
        /// first parameter must equal ident.
        /// </summary>
        protected T GetParam<T>(string ident)
        {
            string kwstr = KeyWords.GetString<T>();

            return SubSections.Where(a => {
                KeyWords.Value kwa = a.KeyWordValue;

                if (kwa.ToString() == kwstr)
                {
                    if (ident.Trim().Length == 0) return true;

                    return ((SectionBase)a).Params[0] == ident;
                }
                return false;
            }).Select(a => (T)a).FirstOrDefault();
        }
        protected T GetParam<T>()
        {
            string kwstr = KeyWords.GetString<T>();

            return SubSections.Where(a => {
                KeyWords.Value kwa = a.KeyWordValue;
                return (kwa.ToString() == kwstr);
            }).Select(a => (T)a).FirstOrDefault();
        }

        /// <summary>
        /// Uses the same match as GetParam&lt;T&gt;() but returns all matches in order, possibly as
        /// an empty list.
        /// </summary>
        protected List<T> GetList<T>()
        {
            string kwstr = KeyWords.GetString<T>();

            return SubSections.Where(a => {
                KeyWords.Value kwa = a.KeyWordValue;
                return (kwa.ToString() == kwstr);
            }).Select(a => (T)a).ToList();
        }

        /// <summary>
        /// Strips CommonPrefix from the runtime type name, e.g. ASAP2Lib.Sections.T_X gives X;
        /// SectionBase itself and other types give an empty string.
        /// </summary>
        public string GetClassTypeKeyWord()
        {
            string s = this.GetType().ToString();

            if (!s.StartsWith(SectionHelper.CommonPrefix))
                return "";

            s = s.Remove(0, SectionHelper.CommonPrefix.Length);
            return s;
        }



        /// <summary>
        /// Sections are equal only if they have the same class keyword and identical, non-empty
        /// parameter lists, so two sections without parameters never compare equal.
        /// </summary>
        public bool Equals(SectionBase other)
        {
            if (this.GetClassTypeKeyWord() != other.GetClassTypeKeyWord())
                return (false);

            int np = this.Params.Count;
            int np2 = other.Params.Count;

            if ((np != np2) || (np == 0))
                return false;

            for (int i = 0; i <= this.Params.Count - 1; i++)
            {
                if (this.Params[i] != other.Params[i])
                    return false;
            }
            return true;
        }


    }
}
