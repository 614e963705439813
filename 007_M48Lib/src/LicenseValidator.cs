/*
 * Loads a license file, decrypts it, parses its lines into state, and then sets Status from a
 * policy string supplied by the LicenseSource. Decryption runs in two layers: RSA with a public
 * key held in resources, then LzmaCrypto with key text from the source. Refresh is the only path
 * that drives the sequence: ReadLicenseText, then ParseLicense, which rebuilds the match flags,
 * dates, Mode and Options, then ApplyPolicy, which reads that state. The constructor runs Refresh
 * once. StartWatchdog repeats Refresh on a background worker and kills the current process as soon
 * as Status is not Active.
 */
using Microsoft.Win32;
using M48Lib.Utils;
using System;
using System.Collections.Generic;
using System.Linq;

internal class LicenseValidator
{

  /// <summary>
  /// Restricted and Terminated each have an alias with the same underlying value, so an alias and
  /// its base name compare equal and cannot be told apart at run time.
  /// </summary>
  public enum LicenseStatus
  {
    Active = 0,

    Restricted = 253,

    Terminated = 254,

    UserDoesNotDecryptAnyCalibration = Restricted,

    StopAfterExit = Terminated
  }

  public enum LicenseKind
  {
    Trial = 0,

    Standard = 1,

    Extended = 2,

    Daily = 3
  }

  private const string SoftwareCodeKey = "CODICE SOFTWARE";

  private const string TimedSoftwareCodeKey = "CODICE SOFTWARE, LICENZA TEMPO";

  private const string ProgramNameKey = "PROGRAM NAME";

  private const string ActivationDateKey = "DATA ATTIVAZIONE";

  private const string ExpirationDateKey = "DATA SCADENZA";

  private const string VisiblePcConfigurationsKey = "CONFIGURAZIONI PC VISIBILI";

  private const string UserModeKey = "MODO UTENTE";

  private const string Level0IfNoLicense = "level0ifnolic";

  private const string KillAlways = "killalways";

  private const string Level3Required = "level3required";

  private const string Level2Max = "level2max";

  /// <summary>
  /// This property, IsPerpetual and IsLicenseInactive all evaluate the same expression: (Mode &lt;
  /// bxr(5)) becomes 0 or 1 and is compared with bxr(0). The three therefore always agree.
  /// </summary>
  public bool IsUnlimited
  {
    get
    {
      return (Mode < NumberLookup.bxr(5) ? 1 : 0) == NumberLookup.bxr(0);
    }
  }

  public bool IsPerpetual
  {
    get
    {
      return (Mode < NumberLookup.bxr(5) ? 1 : 0) == NumberLookup.bxr(0);
    }
  }

  /// <summary>
  /// Maps Modes 0 to 3 to lookup values. Any other Mode, including the -1 that Reset sets, takes
  /// the default branch.
  /// </summary>
  public int ModeDuration
  {
    get
    {
      switch (Mode)
      {
        case 0:
          return NumberLookup.bxr(5);

        case 1:
          return NumberLookup.bxr(42);

        case 2:
          return NumberLookup.bxr(60);

        case 3:
          return NumberLookup.bxr(24);

        default:
          return NumberLookup.bxr(0);
      }
    }
  }

  public LicenseValidator.LicenseStatus Status
  {
    get
    {
      return status;
    }

    private set
    {
      status = value;
    }
  }

  public int Mode
  {
    get
    {
      return mode;
    }

    set
    {
      mode = value;
    }
  }

  /// <summary>
  /// Checks run in order: program match, code match, then expiry, which is consulted only when
  /// timeLimited is set. DateTime comparison uses ticks and ignores Kind, so expirationDate is read
  /// as if it were UTC.
  /// </summary>
  public bool IsLicenseValid()
  {
    if (!programMatches)
    {
      return NumberLookup.bxr(0) != 0;
    }
    if (!codeMatches)
    {
      return NumberLookup.bxr(0) != 0;
    }
    if (timeLimited && DateTime.UtcNow > expirationDate)
    {
      return NumberLookup.bxr(0) != 0;
    }
    return NumberLookup.bxr(2) != 0;
  }

  public bool IsLicenseInactive()
  {
    return (Mode < NumberLookup.bxr(5) ? 1 : 0) == NumberLookup.bxr(0);
  }

  internal LicenseValidator.LicenseOptions Options
  {
    get
    {
      return options;
    }

    set
    {
      options = value;
    }
  }

  /// <summary>
  /// Returns the same lookup-based boolean as ParseLicense's failure paths, which lets them write
  /// return Reset(). activationDate and expirationDate are not cleared. Because timeLimited is
  /// cleared, IsLicenseValid no longer reads the stale expiry.
  /// </summary>
  private bool Reset()
  {
    Options = new LicenseOptions();
    Mode = -1;
    programMatches = NumberLookup.bxr(0) != 0;
    codeMatches = NumberLookup.bxr(0) != 0;
    timeLimited = NumberLookup.bxr(0) != 0;
    return NumberLookup.bxr(0) != 0;
  }

  /// <summary>
  /// Replace strips every occurrence of key, not just the leading one. For example, with key "AB"
  /// the line "AB x AB" becomes " x " before trimming. The trim set holds one character from the
  /// lookup at index bxr(0); any other slots stay '\0'. A final Trim() removes whitespace.
  /// </summary>
  private bool TryReadField(string key, ref string line)
  {
    if (!line.StartsWith(key))
    {
      return NumberLookup.bxr(0) != 0;
    }
    char[] trimChars = new char[NumberLookup.bxr(2)];
    trimChars[NumberLookup.bxr(0)] = (char)NumberLookup.bxr(61);
    line = line.Replace(key, "").Trim(trimChars).Trim();
    return NumberLookup.bxr(2) != 0;
  }

  /// <summary>
  /// Splits the text on a single separator character and tests each visited line against the keys
  /// in a fixed order, where the first match wins. Lines that match no key are skipped. A wrong
  /// code, a wrong program name, unparseable seconds or an unknown mode value stop parsing through
  /// Reset. Refresh ignores the return value and relies only on the fields.
  /// </summary>
  private bool ParseLicense(string text)
  {
    Reset();
    char[] lineSeparators = new char[NumberLookup.bxr(2)];
    lineSeparators[NumberLookup.bxr(0)] = (char)NumberLookup.bxr(11);
    string[] lines = text.Split(lineSeparators, (StringSplitOptions)NumberLookup.bxr(2));
    for (int i = NumberLookup.bxr(0); i < lines.Length; i += NumberLookup.bxr(2))
    {
      string value = lines[i];
      // Matching uses StartsWith, so a key that is a prefix of a later key would capture that
      // later key's lines. The order of these checks therefore matters. The two code branches
      // differ only in whether timeLimited is set.
      if (TryReadField(StringLookup.bxn(18509), ref value))
      {
        if (value == source.gf())
        {
          codeMatches = NumberLookup.bxr(2) != 0;
          timeLimited = NumberLookup.bxr(2) != 0;
          continue;
        }
        return Reset();
      }
      if (TryReadField(StringLookup.bxn(18538), ref value))
      {
        if (value == source.gf())
        {
          codeMatches = NumberLookup.bxr(2) != 0;
          timeLimited = NumberLookup.bxr(0) != 0;
          continue;
        }
        return Reset();
      }
      if (TryReadField(StringLookup.bxn(18554), ref value))
      {
        if (value == source.fo())
        {
          programMatches = NumberLookup.bxr(2) != 0;
          continue;
        }
        return Reset();
      }
      if (TryReadField(StringLookup.bxn(18441), ref value))
      {
        int activationSeconds;
        if (!int.TryParse(value, out activationSeconds))
        {
          return Reset();
        }
        // The value is a signed int count of seconds added to a base date built from lookups. For
        // example, 86400 gives one day after the base. The int range limits the offset to about
        // ±68 years.
        activationDate = new DateTime(NumberLookup.bxr(62), NumberLookup.bxr(2), NumberLookup.bxr(2), NumberLookup.bxr(0), NumberLookup.bxr(0), NumberLookup.bxr(0)).AddSeconds((double)activationSeconds);
        continue;
      }
      if (TryReadField(StringLookup.bxn(18456), ref value))
      {
        int expirationSeconds;
        if (!int.TryParse(value, out expirationSeconds))
        {
          return Reset();
        }
        expirationDate = new DateTime(NumberLookup.bxr(62), NumberLookup.bxr(2), NumberLookup.bxr(2), NumberLookup.bxr(0), NumberLookup.bxr(0), NumberLookup.bxr(0)).AddSeconds((double)expirationSeconds);
        continue;
      }
      if (TryReadField(StringLookup.bxn(18454), ref value))
      {
        // A later options line replaces the Options built from an earlier one.
        Options = new LicenseOptions(value);
        continue;
      }
      // Only the last key remains; a line matching none of the keys is ignored here.
      if (!TryReadField(StringLookup.bxn(18483), ref value))
      {
        continue;
      }
      // Any value outside the four recognised ones resets all parsed state.
      if (value == StringLookup.bxn(19407))
      {
        Mode = NumberLookup.bxr(0);
      }
      else if (value == StringLookup.bxn(19397))
      {
        Mode = NumberLookup.bxr(2);
      }
      else if (value == StringLookup.bxn(19420))
      {
        Mode = NumberLookup.bxr(4);
      }
      else if (value == StringLookup.bxn(19415))
      {
        Mode = NumberLookup.bxr(5);
      }
      else
      {
        return Reset();
      }
    }
    return NumberLookup.bxr(2) != 0;
  }

  /// <summary>
  /// Runs after ParseLicense and branches on the policy string from the source. In the first
  /// branch, an invalid license is overwritten with the flag values a successful code and program
  /// match would set, with timeLimited set the way the non-timed code key sets it. The second
  /// branch fixes Status regardless of the license. The third depends only on the Mode threshold.
  /// Otherwise Mode may be capped, and Status then follows IsLicenseValid.
  /// </summary>
  private void ApplyPolicy()
  {
    string policy = source.fq();
    if (policy == StringLookup.bxn(19437))
    {
      if (!IsLicenseValid())
      {
        Options = new LicenseOptions();
        Mode = NumberLookup.bxr(0);
        programMatches = NumberLookup.bxr(2) != 0;
        codeMatches = NumberLookup.bxr(2) != 0;
        timeLimited = NumberLookup.bxr(0) != 0;
      }
      Status = (LicenseStatus)NumberLookup.bxr(0);
      return;
    }
    if (policy == StringLookup.bxn(19451))
    {
      Status = (LicenseStatus)NumberLookup.bxr(39);
      return;
    }
    if (policy == StringLookup.bxn(19444))
    {
      Status = (LicenseStatus)(Mode < NumberLookup.bxr(5) ? NumberLookup.bxr(38) : NumberLookup.bxr(0));
      return;
    }
    // For this policy, a Mode above bxr(4) is lowered to bxr(4) before the final Status check.
    if (policy == StringLookup.bxn(19333) && Mode > NumberLookup.bxr(4))
    {
      Mode = NumberLookup.bxr(4);
    }
    Status = (LicenseStatus)(!IsLicenseValid() ? NumberLookup.bxr(38) : NumberLookup.bxr(0));
  }

  /// <summary>
  /// ParseLicense must run before ApplyPolicy, because the policy reads IsLicenseValid and Mode.
  /// </summary>
  private bool Refresh()
  {
    string text = ReadLicenseText(licensePath, source.fn());
    ParseLicense(text);
    ApplyPolicy();
    return NumberLookup.bxr(2) != 0;
  }

  /// <summary>
  /// Holds the flags and market codes parsed from the single options line of a license.
  /// </summary>
  internal class LicenseOptions
  {

    public const string TestModeTag = "EW_TEST";

    public const string DebugModeTag = "EW_DEBUG";

    public const string MarketsPrefix = "MARKETS=";

    private bool isTestMode;

    private bool isDebugMode;

    public bool IsTestMode
    {
      get
      {
        return isTestMode;
      }

      set
      {
        isTestMode = value;
      }
    }

    public bool IsDebugMode
    {
      get
      {
        return isDebugMode;
      }

      set
      {
        isDebugMode = value;
      }
    }

    public List<int> Markets
    {
      get
      {
        return markets;
      }

      set
      {
        markets = value;
      }
    }

    /// <summary>
    /// When no markets were parsed, only the single default market from the lookup is accepted;
    /// otherwise the method tests list membership.
    /// </summary>
    public bool ContainsMarket(int market)
    {
      if (Markets.Count <= NumberLookup.bxr(0))
      {
        return market == NumberLookup.bxr(2);
      }
      return Markets.Contains(market);
    }

    /// <summary>
    /// Initialised so that Markets is non-null for options built with the parameterless
    /// constructor.
    /// </summary>
    private List<int> markets = new List<int>();

    public LicenseOptions()
    {
    }

    /// <summary>
    /// Splits the text on the separator characters. Tags are matched as whole elements, because
    /// Contains on the array uses exact equality. Market codes are read only from the first part
    /// containing the prefix; the return after that part means any later market parts are ignored.
    /// </summary>
    public LicenseOptions(string text)
    {
      markets = new List<int>();
      char[] separators = new char[NumberLookup.bxr(4)];
      separators[NumberLookup.bxr(0)] = (char)NumberLookup.bxr(64);
      separators[NumberLookup.bxr(2)] = (char)NumberLookup.bxr(40);
      string[] parts = text.Split(separators, (StringSplitOptions)NumberLookup.bxr(2));
      if (parts.Contains(StringLookup.bxn(19359)))
      {
        IsTestMode = NumberLookup.bxr(2) != 0;
      }
      if (parts.Contains(StringLookup.bxn(19351)))
      {
        IsDebugMode = NumberLookup.bxr(2) != 0;
      }
      for (int i = NumberLookup.bxr(0); i < parts.Length; i += NumberLookup.bxr(2))
      {
        string part = parts[i];
        if (!part.Contains(StringLookup.bxn(19374)))
        {
          continue;
        }
        char[] marketSeparators = new char[NumberLookup.bxr(2)];
        marketSeparators[NumberLookup.bxr(0)] = (char)NumberLookup.bxr(65);
        // Replace removes the prefix wherever it occurs in the part, not only at its start.
        string[] codes = part.Replace(StringLookup.bxn(19374), "").Split(marketSeparators, (StringSplitOptions)NumberLookup.bxr(2));
        for (int j = NumberLookup.bxr(0); j < codes.Length; j += NumberLookup.bxr(2))
        {
          try
          {
            // Convert.ToInt32 with a base accepts only bases 2, 8, 10 or 16 and throws on bad
            // digits. The catch skips each code that fails, so it is silently dropped.
            int market = Convert.ToInt32(codes[j], NumberLookup.bxr(11));
            Markets.Add(market);
          }
          catch (Exception)
          {
          }
        }
        return;
      }
    }
  }

  /// <summary>
  /// Starts at -1, the same value Reset uses, so ModeDuration returns its default branch before any
  /// parse.
  /// </summary>
  private int mode = -1;

  private LicenseOptions options = new LicenseOptions();
  private LicenseValidator.LicenseStatus status;

  private bool programMatches;

  private bool codeMatches;

  private bool timeLimited;

  private DateTime activationDate;

  private DateTime expirationDate;

  private LicenseSource source;

  /// <summary>
  /// The constructor replaces this default with the path it is given.
  /// </summary>
  private string licensePath = StringLookup.bxn(4473);

  /// <summary>
  /// Construction is not cheap: it reads the file, decrypts it and applies the policy synchronously
  /// through Refresh.
  /// </summary>
  public LicenseValidator(string licensePath, LicenseSource source)
  {
    this.licensePath = licensePath;
    this.source = source;
    Refresh();
  }

  /// <summary>
  /// Each call starts a further worker with its own endless loop.
  /// </summary>
  public void StartWatchdog()
  {
    System.ComponentModel.BackgroundWorker worker = new System.ComponentModel.BackgroundWorker();
    worker.DoWork += new System.ComponentModel.DoWorkEventHandler(WatchdogLoop);
    worker.RunWorkerAsync();
  }

  /// <summary>
  /// The new validator shares this instance's source, and its constructor runs ApplyPolicy as well.
  /// A policy that rewrites the match flags therefore affects the result returned here.
  /// </summary>
  public bool ValidateFile(string licensePath)
  {
    LicenseValidator validator = new LicenseValidator(licensePath, source);
    return validator.IsLicenseValid();
  }

  /// <summary>
  /// Any failure, such as a missing file, a wrong key or bad padding, is swallowed and a lookup
  /// fallback string is returned. ParseLicense then parses that fallback string like any other
  /// text.
  /// </summary>
  private static string ReadLicenseText(string path, string key)
  {
    try
    {
      return LzmaCrypto.DecryptWithKeyText(TFRSAEncryption.RsaDecryptLongWithPublic(System.IO.File.ReadAllBytes(path), M48Lib.Properties.Resources.StringResource1, NumberLookup.bxr(49)), key);
    }
    catch (Exception)
    {
    }
    return StringLookup.bxn(513);
  }

  /// <summary>
  /// The loop ends only by killing the process. Kill ends it at once, with no finally blocks or
  /// disposal running. Thread.Sleep takes milliseconds, so the pause between checks is bxr(63)
  /// milliseconds.
  /// </summary>
  private void WatchdogLoop(object sender, System.ComponentModel.DoWorkEventArgs e)
  {
    while (true)
    {
      Refresh();
      if (Status != LicenseStatus.Active)
      {
        System.Diagnostics.Process.GetCurrentProcess().Kill();
        return;
      }
      System.Threading.Thread.Sleep(NumberLookup.bxr(63));
    }
  }
}
