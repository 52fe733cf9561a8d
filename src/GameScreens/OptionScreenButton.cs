/*
 * Extends ScreenButton into a menu button that cycles through a list of option strings, draws the
 * current one as text, and tints its sprite by hover or activated state. The current index wraps
 * around in both directions. A separate initial index can be set with SetInitialValue or
 * ChangeToOption, and ResetToInitialValue restores the selection to it. Options must be added with
 * AddOption before Draw or GetCurrentOption, because both index the list directly and would throw
 * on an empty one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bash.Managers;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;

namespace Bash.GameScreens
{
    public class OptionScreenButton : ScreenButton
    {
        private bool m_IsKeyButton;

        /// <summary>
        /// Option texts in insertion order; m_CurrentActiveOption and m_InitialActiveOption are
        /// indexes into this list.
        /// </summary>
        private List<string> m_Options;
        private SpriteFont m_Font;
        private int m_CurrentActiveOption;
        private int m_InitialActiveOption;
        private Vector2 m_TextPosition;
        public ButtonType ButtonType;
        private bool m_Activated;
        private TextLabel m_TextLabel;
        private Color m_NormalColor;
        private Color m_ActiveColor;

        public bool IsKeyButton
        {
            get { return m_IsKeyButton; }
            set { m_IsKeyButton = value; }
        }

        public bool Activated
        {
            get { return m_Activated; }
            set { m_Activated = value; }
        }

        public TextLabel TextLabel
        {
            get { return m_TextLabel; }
            set { m_TextLabel = value; }
        }

        public Color NormalColor
        {
            get { return m_NormalColor; }
            set { m_NormalColor = value; }
        }

        public Color ActiveColor
        {
            get { return m_ActiveColor; }
            set { m_ActiveColor = value; }
        }

        /// <summary>
        /// Extra multiplier for the sprite size only; the option text is scaled by
        /// Main.SCALE_FACTOR_WIDTH alone.
        /// </summary>
        private float m_ScaleFactor = 1.0f;

        public OptionScreenButton(Texture2D spriteSheet,
           Rectangle normalRect,
           Rectangle hoverRect,
           GAMESCREENTYPE screenType,
           float x,
           float y,
           SpriteFont font)
            : base(spriteSheet, normalRect, hoverRect, screenType, x, y)
        {
            m_Options = new List<string>();
            m_Font = font;
            // The text starts at the button's own inherited position until SetTextPosition moves
            // it.
            m_TextPosition = m_Position;
        }

        public OptionScreenButton(Texture2D spriteSheet,
          Rectangle normalRect,
          Rectangle hoverRect,
          GAMESCREENTYPE screenType,
          float x,
          float y,
          SpriteFont font,
          float scale)
            : this(spriteSheet, normalRect, hoverRect, screenType, x, y, font)
        {
            m_ScaleFactor = scale;
        }

        public void AddOption(string option)
        {
            m_Options.Add(option);
        }

        public void SetTextPosition(Vector2 position)
        {
            m_TextPosition = position;
        }

        public void Draw(SpriteBatch batch)
        {
            // The text uses the normal color in every state; only the sprite tint changes.
            batch.DrawString(m_Font, m_Options[m_CurrentActiveOption],
                      m_TextPosition,
                      m_NormalColor, 0.0f,
                      new Vector2(0, 0),
                      Main.SCALE_FACTOR_WIDTH,
                      SpriteEffects.None, 0.0f);


            // Hover wins over Activated; both draw the hover region and differ only in tint. As a
            // size example, a 200-wide region with SCALE_FACTOR_WIDTH 1.5 and scale 0.5 is cast to
            // 150 pixels.
            if (IsHovered())
            {
                batch.Draw(m_SpriteSheet,
                               new Rectangle((int)m_Position.X,
                                   (int)m_Position.Y,
                                   (int)(m_HoverRect.Width * Main.SCALE_FACTOR_WIDTH * m_ScaleFactor),
                                   (int)(m_HoverRect.Height * Main.SCALE_FACTOR_HEIGHT * m_ScaleFactor)),
                               m_HoverRect,
                               NormalColor);
            }
            else if (Activated)
            {
                batch.Draw(m_SpriteSheet,
                               new Rectangle((int)m_Position.X,
                                   (int)m_Position.Y,
                                   (int)(m_HoverRect.Width * Main.SCALE_FACTOR_WIDTH * m_ScaleFactor),
                                   (int)(m_HoverRect.Height * Main.SCALE_FACTOR_HEIGHT * m_ScaleFactor)),
                               m_HoverRect,
                               ActiveColor);
            }
            else
            {
                batch.Draw(m_SpriteSheet,
                               new Rectangle((int)m_Position.X,
                                   (int)m_Position.Y,
                                   (int)(m_NormalRect.Width * Main.SCALE_FACTOR_WIDTH * m_ScaleFactor),
                                   (int)(m_NormalRect.Height * Main.SCALE_FACTOR_HEIGHT * m_ScaleFactor)),
                               m_NormalRect,
                               NormalColor);
            }
        }

        /// <summary>
        /// Adds nothing beyond the base update.
        /// </summary>
        public override void Update(GameTime gameTime)
        {
            base.Update(gameTime);
        }

        /// <summary>
        /// Steps forward and wraps: with three options, index 2 becomes 3 and then 0.
        /// </summary>
        public void ShowNextOption()
        {
            m_CurrentActiveOption++;
            if (m_CurrentActiveOption == m_Options.Count)
            {
                m_CurrentActiveOption = 0;
            }
        }

        /// <summary>
        /// Steps back and wraps: index 0 becomes -1 and then Count - 1, which is 2 for three
        /// options.
        /// </summary>
        public void ShowPreviousOption()
        {
            m_CurrentActiveOption--;
            if (m_CurrentActiveOption < 0)
            {
                m_CurrentActiveOption = (m_Options.Count - 1);
            }
        }

        /// <summary>
        /// Replaces the text of the selected entry rather than changing which entry is selected.
        /// </summary>
        public void SetCurrentOption(string text)
        {
          
            m_Options[m_CurrentActiveOption] = text;
        }

        /// <summary>
        /// Selects the entry equal to text and also makes it the initial value. With duplicates the
        /// last match wins, and with no match both indexes stay as they were.
        /// </summary>
        public void ChangeToOption(string text)
        {
            for (int i = 0; i < m_Options.Count; i++)
            {
                if (m_Options[i] == text)
                {
                    m_CurrentActiveOption = i;
                    m_InitialActiveOption = i;
                }
            }
        }

        public String GetCurrentOption()
        {
            return m_Options[m_CurrentActiveOption];
        }

        /// <summary>
        /// Snapshots the current index so that later Show calls can be undone by
        /// ResetToInitialValue.
        /// </summary>
        public void SetInitialValue()
        {
            m_InitialActiveOption = m_CurrentActiveOption;
        }

        public void ResetToInitialValue()
        {
            m_CurrentActiveOption = m_InitialActiveOption;
        }


    }

}
