using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace ASAP2Lib
{
    /// <summary>
    /// Simple sections logger
    /// </summary>
    public class Logger
    {
        /// <summary>
        /// Logger section
        /// </summary>
        public class Section
        {

            private string _title;
            /// <summary>
            /// Section title
            /// </summary>
            public string Title
            {
                get { return _title; }
                set { _title = value; }
            }

            private string _text;
            /// <summary>
            /// Section text
            /// </summary>
            public string Text
            {
                get { return _text; }
                set { _text = value; }
            }

            /// <summary>
            /// Constructor with mandatory parameter
            /// </summary>
            /// <param name="p_title">Section title</param>
            public Section(string p_title)
            {
                this.Title = p_title;
            }
        }

        /// <summary>
        /// Sections keep insertion order; IndexOf returns the first match by exact, case-sensitive
        /// title, so a repeated title always finds the earliest entry.
        /// </summary>
        public class SectionCollection : List<Section>
        {
            /// <summary>
            /// IndexOf with section search
            /// </summary>
            /// <param name="p_title">Section title to be searched</param>
            /// <returns>Section index or -1</returns>
            public int IndexOf(string p_title)
            {
                // A linear scan is used so lookup works while titles stay mutable after insertion.
                for (int i = 0; i < this.Count; i++)
                {
                    if (this[i].Title == p_title)
                    {
                        return i;
                    }
                }
                return -1;
            }

        }
        private SectionCollection _sections;
        /// <summary>
        /// Log sections
        /// </summary>
        public SectionCollection Sections
        {
            get { return _sections; }
            set { _sections = value; }
        }

        private string _title;
        /// <summary>
        /// Title
        /// </summary>
        public string Title
        {
            get { return _title; }
            set { _title = value; }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="p_title">Title parameter assigned</param>
        public Logger(string p_title)
        {
            this.Title = p_title;
            this.Sections = new SectionCollection();
        }

        /// <summary>
        /// Constructor without title
        /// </summary>
        public Logger()
        {
            this.Title = "";
            this.Sections = new SectionCollection();
        }

        /// <summary>
        /// Adding of the section
        /// </summary>
        /// <param name="p_title">Section title</param>
        public void AddSection(string p_title)
        {
            // Text starts empty rather than null so ToString prints a blank line for an untouched
            // section.
            Section s = new Section(p_title);
            s.Text = "";
            this.Sections.Add(s);
        }

        /// <summary>
        /// Setting of the section text of the last created section; nothing happens if no section is created
        /// </summary>
        /// <param name="p_text">Text to be set</param>
        public void SetLastSectionText(string p_text)
        {
            // Only the most recently added section is targeted, so callers must AddSection before
            // setting text or the call does nothing.
            if (this.Sections.Count>0) // If some section exists then modify its text
            {
                int l_index = this.Sections.Count - 1;

                this.Sections[l_index].Text = p_text;
            }
        }

        /// <summary>
        /// ToString function - override of the original to correctly print Section collection
        /// </summary>
        /// <returns>Coverted context of the log</returns>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            // Output is sorted by title, not by insertion order; OrderBy is stable, so sections
            // with equal titles keep their insertion order.
            var q = (this.Sections.OrderBy(t => t.Title)).ToList();

            // The logger title heads the output, followed by a blank line, then each section as
            // title, text and a blank line.
            sb.AppendLine(this.Title);
            sb.AppendLine();

            foreach (Section s in q)
            {
                sb.AppendLine(s.Title);
                sb.AppendLine(s.Text);
                sb.AppendLine();
            }
            return sb.ToString();
        }
    }
}
