/*
 * Paints a one-line label whose characters cycle through rainbow hues with a pulsing glow, shimmer
 * and animated trailing dots in active states, and plain grey or red text in Idle and Error. A
 * WinForms Timer drives OnTick, which advances three phase angles and a dot counter, then
 * invalidates so OnPaint redraws from that shared state. Setting State starts or stops the timer,
 * and the other properties clamp their values and trigger a repaint.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace AILabel
{
public enum LlmAnimationState
{
    Idle,
    Thinking,
    Generating,
    Connected,
    Error
}

public partial class RainbowLlmLabel : UserControl
{
    /// <summary>
    /// Radians added per tick to each phase before OnTick scales them by the state's speed
    /// multiplier.
    /// </summary>
    private const float PHASE_STEP_BASE = 0.04f;
    private const float GLOW_STEP_BASE = 0.08f;
    private const float SHIMMER_STEP_BASE = 0.06f;

    private float _phase;
    private float _glowPulse;
    private float _shimmerPhase;
    private int _dotPhase;
    private int _dotTick;

    [AccessedThroughProperty("_timer")]
    private Timer __timer;
    /// <summary>
    /// Replacing the timer moves the Tick subscription from the old instance to the new one, so
    /// only the current timer calls OnTick.
    /// </summary>
    private Timer _timer
    {
        get
        {
            return __timer;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            if (__timer != null)
            {
                __timer.Tick -= OnTick;
            }
            __timer = value;
            if (__timer != null)
            {
                __timer.Tick += OnTick;
            }
        }
    }

    public RainbowLlmLabel()
    {
        _phase = 0f;
        _glowPulse = 0f;
        _shimmerPhase = 0f;
        _dotPhase = 0;
        _dotTick = 0;
        // Assigning through the property hooks OnTick, but the timer runs only once State is set
        // to Thinking, Generating or Connected.
        _timer = new Timer
        {
            Interval = 30
        };
        _labelText = "";
        _state = LlmAnimationState.Idle;
        _fontSize = 10.5f;
        _hueSpread = 0.1f;
        _animDots = true;
        // All drawing happens in OnPaint, double-buffered, and ResizeRedraw repaints the whole
        // control after a size change.
        SetStyle(ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
        BackColor = Color.Transparent;
        ForeColor = Color.White;
        Size = new Size(400, 44);
        Font = new Font("Segoe UI", 8.5f, FontStyle.Bold);
    }

    private string _labelText;
    public string LabelText
    {
        get { return _labelText; }
        set { _labelText = value; Invalidate(); }
    }

    private LlmAnimationState _state;
    public LlmAnimationState State
    {
        get { return _state; }
        set
        {
            _state = value;
            // Idle and Error are drawn as static text, so the timer is stopped; every other state
            // keeps it running.
            switch (value)
            {
                case LlmAnimationState.Idle:
                case LlmAnimationState.Error:
                    _timer.Stop();
                    break;
                default:
                    _timer.Start();
                    break;
            }
            Invalidate();
        }
    }

    private float _fontSize;
    public float FontSize
    {
        get { return _fontSize; }
        // Used only by the animated path; Idle and Error text ignores it.
        set { _fontSize = Math.Max(6f, value); Invalidate(); }
    }

    private float _hueSpread;
    public float HueSpread
    {
        get { return _hueSpread; }
        // Hue offset between neighbouring characters, clamped to 0.01 to 0.5; at 0.1, ten
        // characters span one full colour cycle.
        set { _hueSpread = Math.Max(0.01f, Math.Min(0.5f, value)); Invalidate(); }
    }

    public int FrameInterval
    {
        get { return _timer.Interval; }
        // At least 10 ms; this also sets the dot speed, because ticksPerDot is derived from the
        // interval.
        set { _timer.Interval = Math.Max(10, value); }
    }

    private bool _animDots;
    public bool AnimateDots
    {
        get { return _animDots; }
        set { _animDots = value; Invalidate(); }
    }

    private void OnTick(object sender, EventArgs e)
    {
        // Generating runs at 1.8x, Thinking at 1.0x, and Connected, the only other state with a
        // running timer, at 0.7x.
        float speedMul;
        switch (_state)
        {
            case LlmAnimationState.Thinking:
                speedMul = 1.0f;
                break;
            case LlmAnimationState.Generating:
                speedMul = 1.8f;
                break;
            default:
                speedMul = 0.7f;
                break;
        }

        // Each phase wraps at 2π; in Generating, for example, _phase gains 0.04 × 1.8 = 0.072 rad
        // per tick.
        _phase = (_phase + PHASE_STEP_BASE * speedMul) % ((float)Math.PI * 2f);
        _glowPulse = (_glowPulse + GLOW_STEP_BASE * speedMul) % ((float)Math.PI * 2f);
        _shimmerPhase = (_shimmerPhase + SHIMMER_STEP_BASE * speedMul) % ((float)Math.PI * 2f);

        if(_animDots)
        {
            _dotTick++;
            // Aims at about 400 ms per dot step: a 20 ms interval gives 20 ticks and 30 ms gives
            // 13. Above 800 ms this rounds to 0, so the dots advance on every tick.
            int ticksPerDot = (int)Math.Round(400.0 / _timer.Interval);
            if (_dotTick >= ticksPerDot)
            {
                _dotTick = 0;
                _dotPhase = (_dotPhase + 1) % 4;
            }
        }

        Invalidate();
    }

    protected override void OnPaint(PaintEventArgs e)
    {
        base.OnPaint(e);

        var g = e.Graphics;
        g.SmoothingMode = SmoothingMode.Default;
        g.TextRenderingHint = TextRenderingHint.SystemDefault;

        
        string text = _labelText;
        // Null or empty text paints nothing beyond the base background.
        if (string.IsNullOrEmpty(text))
        {
            return;
        }

        if (_animDots && _state != LlmAnimationState.Idle && _state != LlmAnimationState.Error)
        {
            string dotStr = new string('.', _dotPhase);
            // Existing trailing dots are stripped, then 0 to 3 dots are padded with spaces to
            // three characters so the width stays steady; "Thinking..." at _dotPhase 2 becomes
            // "Thinking.. ".
            text = text.TrimEnd('.') + dotStr + new string(' ', 3 - _dotPhase);
        }

        switch (_state)
        {
            case LlmAnimationState.Idle:
                DrawStaticText(g, text, Color.FromArgb(160, 170, 185), FontStyle.Regular);
                break;
            case LlmAnimationState.Error:
                DrawStaticText(g, text, Color.FromArgb(255, 85, 85), FontStyle.Bold);
                break;
            default:
                using (Font font = new Font(SystemFonts.MessageBoxFont.Name, this._fontSize, FontStyle.Bold, GraphicsUnit.Point))
                {
                    var fmt = StringFormat.GenericTypographic;
                    // The measured height is used only to centre the text vertically; x stays
                    // fixed at 5.
                    var textSize = g.MeasureString(text, font, 10000, fmt);
                    float x = 5f;
                    float y = (Height - textSize.Height) / 2f;
                    // glowAlpha swings between 40 and 160; dividing it by 8 gives each of the
                    // eight halo copies an alpha of 5 to 20.
                    int glowAlpha = (int)Math.Round(100.0 + 60.0 * Math.Sin(_glowPulse));
                    // Connected pulls each hue 35% toward 0.33 (green); for example, 0.8 becomes
                    // 0.8 × 0.65 + 0.33 × 0.35 ≈ 0.636.
                    float flashBoost = (_state == LlmAnimationState.Connected) ? 0.35f : 0f;
                    float penX = x;
                    for (int i = 0; i < text.Length; i++)
                    {
                        string ch = text[i].ToString();
                        // Phase fraction plus a per-character offset, kept in 0 to 1; at _phase π,
                        // i = 3 and spread 0.1, hue = 0.5 + 0.3 = 0.8.
                        float hue = (_phase / ((float)Math.PI * 2f) + i * _hueSpread) % 1.0f;
                        if (hue < 0f) hue += 1f;
                        if (flashBoost > 0f)
                        {
                            hue = (hue * (1f - flashBoost)) + (0.33f * flashBoost);
                            hue %= 1.0f;
                        }

                        // Brightness ripples between 0.7 and 1.0, each character 0.45 rad behind
                        // the one before it.
                        float brightness = 0.85f + 0.15f * (float)Math.Sin(_shimmerPhase + i * 0.45f);
                        var charColor = HsvToRgb(hue, 1f, brightness);
                        using (var glowBrush = new SolidBrush(Color.FromArgb(glowAlpha / 8, charColor)))
                        {
                            // Eight faint copies offset ±2 px around the glyph, skipping the
                            // centre, are drawn before the solid glyph so it stays on top.
                            for (int dx = -2; dx <= 2; dx += 2)
                            {
                                for (int dy = -2; dy <= 2; dy += 2)
                                {
                                    if (dx != 0 || dy != 0)
                                    {
                                        g.DrawString(ch, font, glowBrush, penX + dx, y + dy);
                                    }
                                }
                            }
                        }

                        using (var brush = new SolidBrush(charColor))
                        {
                            g.DrawString(ch, font, brush, penX, y);
                        }

                        // Characters are drawn one at a time, so the pen advances by each one's
                        // measured width; under this format a lone space measures almost nothing,
                        // because trailing spaces are excluded.
                        float charWidth = g.MeasureString(ch, font, new PointF(0f, 0f), fmt).Width;
                        if (ch == " ")
                            charWidth = g.MeasureString("l", font, new PointF(0f, 0f), fmt).Width;  //keep spaces the same width
                        penX += charWidth;
                    }

                    fmt.Dispose();
                    break;
                }
        }
    }

    /// <summary>
    /// Used for Idle and Error: one DrawString in a fixed colour at x = 5, vertically centred by
    /// the measured height.
    /// </summary>
    private void DrawStaticText(Graphics g, string text, Color col, FontStyle style)
    {
        using (var brush = new SolidBrush(col))
        {
            var textSize = g.MeasureString(text, SystemFonts.DefaultFont);
            g.DrawString(text, SystemFonts.MessageBoxFont, brush, 5f, (Height - textSize.Height) / 2f);
        }
    }

    /// <summary>
    /// Converts HSV to RGB by sextant, with h in 0 to 1. For h = 0.8, s = 1, v = 1: hi = 4, f =
    /// 0.8, p = 0 and t = 0.8, which gives (204, 0, 255).
    /// </summary>
    private static Color HsvToRgb(float h, float s, float v)
    {
        // The % 6 maps h = 1.0 back to sextant 0 (red).
        int hi = (int)Math.Floor(h * 6f) % 6;
        float f = (float)(h * 6f - Math.Floor(h * 6f));
        float p = v * (1f - s);
        float q = v * (1f - f * s);
        float t = v * (1f - (1f - f) * s);

        float r, g, b;
        switch (hi)
        {
            case 0:
                r = v; g = t; b = p; break;
            case 1:
                r = q; g = v; b = p; break;
            case 2:
                r = p; g = v; b = t; break;
            case 3:
                r = p; g = q; b = v; break;
            case 4:
                r = t; g = p; b = v; break;
            default:
                r = v; g = p; b = q; break;
        }

        // Math.Min caps the rounded channels at 255.
        return Color.FromArgb(Math.Min(255, (int)Math.Round(r * 255f)), Math.Min(255, (int)Math.Round(g * 255f)), Math.Min(255, (int)Math.Round(b * 255f)));
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            // The control creates and owns this timer, so it stops and releases it here.
            _timer.Stop();
            _timer.Dispose();
        }
        base.Dispose(disposing);
    }
}
}
