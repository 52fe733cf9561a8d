/*
 * The static HUD draws the hero's scrap count, health bars, ammo and weapon icon each frame, adds
 * a boss health bar while the level's boss is active, and keeps a queue of informatic messages
 * shown one at a time. Initialize must run before anything else: it loads the digit textures and
 * sprite sheet, caches the source rectangle of each HUD piece and creates the message list that
 * the other methods read. Update eases the displayed scrap number toward HeroData.ScrapAmount,
 * while Draw reads HeroData and Main directly and multiplies every unscaled offset by
 * Main.SCALE_FACTOR_WIDTH or SCALE_FACTOR_HEIGHT. Both drawing entry points share one SpriteBatch
 * and reset the device's alpha blending and depth buffer once the batch ends.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Bash.Utils;
using SpriteSheetRuntime;
using Bash.HeroNS;

namespace Bash.HUDNS
{
    /// <summary>
    /// hud, displaying current hero attributes
    /// </summary>
    public static class HUD
    {
        private static GraphicsDevice m_GraphicsDevice = null;
        private static SpriteBatch m_SpriteBatch = null;

        private static SpriteSheet m_SpriteSheet = null;

        /// <summary>
        /// Source rectangles of the four weapon icons on the sprite sheet; SetWeaponIcon copies one
        /// of them into m_CurrentWeaponIcon.
        /// </summary>
        private static Rectangle m_WeaponFrosterIcoRect;
        private static Rectangle m_WeaponPulsatorIcoRect;
        private static Rectangle m_WeaponBiobubblerIcoRect;
        private static Rectangle m_WeaponInflaminatorIcoRect;

        private static Rectangle m_HudWeaponBoxRect;
        private static Rectangle m_HudScrapBoxRect;
        private static Rectangle m_HudHealthBoxRect;

        private static Rectangle m_HudHealthBarMainRect;
        private static Rectangle m_HudHealthBarSmallRect;

        private static Rectangle m_CurrentWeaponIcon;

        private static Rectangle m_LordCrudeHealthRect;
        private static Rectangle m_LordCrudeHealthBgRect;
        private static Rectangle m_LordCrudeIconRect;

        /// <summary>
        /// Unscaled layout units: m_HudMiddleWidth is used only to place the small health bars, and
        /// m_BorderOffset is the margin from the screen edge that every element starts from.
        /// </summary>
        private static int m_HudMiddleWidth = 340;
        private static int m_BorderOffset = 25;
        /// <summary>
        /// With X = W/2 - (mainWidth/2 - (-6)) units, the negative X offset moves the main bar 6
        /// units left of centre; the Y offset puts it 15 units below the top margin.
        /// </summary>
        private static int m_HealthMainBarOffsetX = -6;
        private static int m_HealthMainBarOffsetY = 15;
        
        private static BitmapFontHelper m_FontHelperLargeDigits = null;
        private static BitmapFontHelper m_FontHelperSmallDigits = null;

        private static Texture2D m_HUDDigitsBigTexture = null;
        private static Texture2D m_HUDDigitsSmallTexture = null;

        /// <summary>
        /// Pending messages in arrival order; only index 0 is updated and drawn, and
        /// AddInformaticMessage keeps at most one message per type.
        /// </summary>
        private static List<InformaticMessage> m_InformaticMessages = null;

        /// <summary>
        /// Scrap value actually shown on screen, which lags behind HeroData.ScrapAmount so the
        /// counter rolls up instead of jumping.
        /// </summary>
        private static int m_OldScrapAmount = 0;

        public static void Initialize(ContentManager content, GraphicsDevice graphicsDevice)
        {
            m_GraphicsDevice = graphicsDevice;

            m_HUDDigitsBigTexture = content.Load<Texture2D>("Fonts/spritefont-huddigits-big");
            m_HUDDigitsSmallTexture = content.Load<Texture2D>("Fonts/spritefont-huddigits-small");

            // Glyphs are looked up by these characters in texture order; the small set also
            // carries '/' for the ammo maximum.
            m_FontHelperLargeDigits = new BitmapFontHelper("0123456789", m_HUDDigitsBigTexture);
            m_FontHelperSmallDigits = new BitmapFontHelper("0123456789/", m_HUDDigitsSmallTexture); 

            m_SpriteSheet = content.Load<SpriteSheet>("Screens/SpriteSheet");

            m_SpriteBatch = new SpriteBatch(graphicsDevice);

            m_WeaponFrosterIcoRect = m_SpriteSheet.SourceRectangle("hud-weaponicon-froster");
            m_WeaponPulsatorIcoRect = m_SpriteSheet.SourceRectangle("hud-weaponicon-pulsator");
            m_WeaponBiobubblerIcoRect = m_SpriteSheet.SourceRectangle("hud-weaponicon-biobubbler");
            m_WeaponInflaminatorIcoRect = m_SpriteSheet.SourceRectangle("hud-weaponicon-inflaminator");

            m_LordCrudeHealthRect = m_SpriteSheet.SourceRectangle("hud-lord-crude-health");
            m_LordCrudeHealthBgRect = m_SpriteSheet.SourceRectangle("hud-lord-crude-health-bg");
            m_LordCrudeIconRect = m_SpriteSheet.SourceRectangle("hud-lord-crude");

            m_HudWeaponBoxRect = m_SpriteSheet.SourceRectangle("hud-box-ammo");
            m_HudHealthBoxRect = m_SpriteSheet.SourceRectangle("hud-box-health");
            m_HudScrapBoxRect = m_SpriteSheet.SourceRectangle("hud-box-scrap");

            m_HudHealthBarMainRect  = m_SpriteSheet.SourceRectangle("hud-health-bar-main");
            m_HudHealthBarSmallRect = m_SpriteSheet.SourceRectangle("hud-health-bar-small");

            // Reads Main.GetWeapon(), so the current weapon must already exist when Initialize
            // runs.
            SetWeaponIcon();

            m_InformaticMessages = new List<InformaticMessage>();
            InformaticMessage.Init(content, graphicsDevice);
        }

        public static void Update()
        {
            // Step is one tenth of the gap between real and shown scrap. Going from 0 to 100 the
            // shown value becomes 10, then 19 (gap 90), then 27 (gap 81 gives 8.1, truncated to
            // 8), and so on.
            float percent = ((float)HeroData.ScrapAmount * 1f- (float)m_OldScrapAmount * 1f) / 10f;

            // Once the gap is under 10, or scrap has dropped (negative step), the shown value
            // snaps straight to the real amount.
            if (percent < 1f)
            {
                m_OldScrapAmount = HeroData.ScrapAmount;
                return;
            }
            else
            {
                m_OldScrapAmount += (int)percent;
            }
        }

        public static void UpdateInformaticMessages(GameTime gameTime)
        {
            if (m_InformaticMessages.Count == 0)
                return;

            // Only the head of the queue advances; once it finishes and is removed, the next
            // message starts on the following call.
            InformaticMessage infoMessage = m_InformaticMessages[0];

            infoMessage.Update(gameTime);

            if (infoMessage.HasFinished())
            {
                m_InformaticMessages.Remove(infoMessage);
            }
        }

        public static void DrawInformaticMessages()
        {
            if (m_InformaticMessages.Count == 0)
                return;

            // SaveStateMode.None means the batch leaves its render state behind, which is why the
            // flags are reset after End.
            m_SpriteBatch.Begin(SpriteBlendMode.AlphaBlend, SpriteSortMode.Immediate, SaveStateMode.None);

            m_InformaticMessages[0].Draw(m_SpriteBatch);

            m_SpriteBatch.End();

            // Switching blending off and depth testing back on returns the device to the state
            // later 3D drawing expects.
            m_GraphicsDevice.RenderState.AlphaBlendEnable = false;
            m_GraphicsDevice.RenderState.DepthBufferEnable = true;
        }

        public static void AddInformaticMessage(InformaticMessage message)
        {
            // Compared against every queued message, including the one showing now, so a message
            // of a type already queued is silently dropped.
            foreach (InformaticMessage toAdd in m_InformaticMessages)
            {
                if (toAdd.GetInformaticMessageType() == message.GetInformaticMessageType())
                    return;
            }

            m_InformaticMessages.Add(message);
        }

        public static bool HasInformaticMessages()
        {
            return m_InformaticMessages.Count > 0;
        }

        public static void Draw()
        {
            // With Immediate sorting, sprites appear in call order, so the boxes drawn first end
            // up beneath the bars, digits and icons drawn after them.
            m_SpriteBatch.Begin(SpriteBlendMode.AlphaBlend, SpriteSortMode.Immediate, SaveStateMode.None);

            DrawHUDElements(m_SpriteBatch);
            DrawHealth(m_SpriteBatch);
            DrawScrapAmount(m_SpriteBatch);
            DrawWeaponStatus(m_SpriteBatch);

            // The boss bar is drawn only while the current level's boss is active.
            if(Main.GetCurrentLevel().Boss.Active)
                DrawLordCrude(m_SpriteBatch);

            m_SpriteBatch.End();

            m_GraphicsDevice.RenderState.AlphaBlendEnable = false;
            m_GraphicsDevice.RenderState.DepthBufferEnable = true;
        }

        private static void DrawHUDElements(SpriteBatch batch)
        {
            // Scrap box sits in the top-left corner, inset by the margin on both axes.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_BorderOffset * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_BorderOffset * Main.SCALE_FACTOR_HEIGHT),
                              (int)(m_HudScrapBoxRect.Width * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_HudScrapBoxRect.Height * Main.SCALE_FACTOR_HEIGHT)), m_HudScrapBoxRect, Color.White);

            // Weapon box is right-aligned: its left edge is the viewport width minus its scaled
            // width minus the margin.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width - (m_HudWeaponBoxRect.Width * Main.SCALE_FACTOR_WIDTH) - m_BorderOffset * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_BorderOffset * Main.SCALE_FACTOR_HEIGHT),
                              (int)(m_HudWeaponBoxRect.Width * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_HudWeaponBoxRect.Height * Main.SCALE_FACTOR_HEIGHT)), m_HudWeaponBoxRect, Color.White);

            // Health box is centred horizontally and then nudged 5 scaled units left.
            batch.Draw(m_SpriteSheet.Texture,
                 new Rectangle((int)((m_GraphicsDevice.Viewport.Width / 2) - (m_HudHealthBoxRect.Width * Main.SCALE_FACTOR_WIDTH / 2f) - 5 * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_BorderOffset * Main.SCALE_FACTOR_HEIGHT),
                              (int)(m_HudHealthBoxRect.Width * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_HudHealthBoxRect.Height * Main.SCALE_FACTOR_HEIGHT)), m_HudHealthBoxRect, Color.White);
        }

        private static void DrawHealth(SpriteBatch batch)
        { 
            // Each bar width treats health as a percentage of the sprite width; a 200-pixel bar at
            // health 75 gives 200/100*75 = 150.
            int torsoHealth  = (int)((m_HudHealthBarMainRect.Width/100f) * HeroData.HealthTorso);
            int helmetHealth = (int)((m_HudHealthBarSmallRect.Width / 100f) * HeroData.HealthHelmet);
            int armHealth    = (int)((m_HudHealthBarSmallRect.Width / 100f) * HeroData.HealthArms);
            int legHealth    = (int)((m_HudHealthBarSmallRect.Width / 100f) * HeroData.HealthLegs);

            // Torso health above 100 would stretch the bar past its sprite width, so it is capped
            // at full width.
            if (torsoHealth > m_HudHealthBarMainRect.Width)
                torsoHealth = m_HudHealthBarMainRect.Width;

            #region == MAIN BAR

            // The source rectangle stays the whole bar while the destination width shrinks, so the
            // image is squeezed horizontally rather than cropped.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)((m_GraphicsDevice.Viewport.Width / 2) - ((m_HudHealthBarMainRect.Width / 2) * Main.SCALE_FACTOR_WIDTH - m_HealthMainBarOffsetX * Main.SCALE_FACTOR_WIDTH)),
                              (int)(m_BorderOffset * Main.SCALE_FACTOR_HEIGHT + m_HealthMainBarOffsetY * Main.SCALE_FACTOR_HEIGHT),
                              (int)(torsoHealth * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_HudHealthBarMainRect.Height * Main.SCALE_FACTOR_HEIGHT)), 
                              m_HudHealthBarMainRect, 
                              Color.White);
            #endregion

            #region == SMALL BARS
            // Small bars share a left reference of W/2 - (170 + 4) units and sit 45 units below
            // the margin; helmet, arms and legs start 43, 130 and 216 units across from it.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width / 2) - ((int)((m_HudMiddleWidth / 2) * Main.SCALE_FACTOR_WIDTH + 4 * Main.SCALE_FACTOR_WIDTH)) + (int)(43 * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_BorderOffset * Main.SCALE_FACTOR_HEIGHT + 45 * Main.SCALE_FACTOR_HEIGHT),
                              (int)(helmetHealth * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_HudHealthBarSmallRect.Height * Main.SCALE_FACTOR_HEIGHT)),
                              m_HudHealthBarSmallRect,
                              Color.White);

            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width / 2) - ((int)((m_HudMiddleWidth / 2) * Main.SCALE_FACTOR_WIDTH + 4 * Main.SCALE_FACTOR_WIDTH)) + (int)(130 * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_BorderOffset * Main.SCALE_FACTOR_HEIGHT + 45 * Main.SCALE_FACTOR_HEIGHT),
                              (int)(armHealth * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_HudHealthBarSmallRect.Height * Main.SCALE_FACTOR_HEIGHT)),
                              m_HudHealthBarSmallRect,
                              Color.White);

            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width / 2) - ((int)((m_HudMiddleWidth / 2) * Main.SCALE_FACTOR_WIDTH + 4 * Main.SCALE_FACTOR_WIDTH)) + (int)(216 * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_BorderOffset * Main.SCALE_FACTOR_HEIGHT + 45 * Main.SCALE_FACTOR_HEIGHT),
                              (int)(legHealth * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_HudHealthBarSmallRect.Height * Main.SCALE_FACTOR_HEIGHT)),
                              m_HudHealthBarSmallRect,
                              Color.White);  
            #endregion

            // Torso health is truncated to an integer and drawn right to left from 30 units right
            // of the screen centre.
            m_FontHelperSmallDigits.DrawRightToLeft(((int)(HeroData.HealthTorso)).ToString(),
                (m_GraphicsDevice.Viewport.Width / 2) + ((int)(30 * Main.SCALE_FACTOR_WIDTH)),
                 (m_BorderOffset * Main.SCALE_FACTOR_HEIGHT) + (15 * Main.SCALE_FACTOR_HEIGHT), -5, batch);
        }

        private static void DrawWeaponStatus(SpriteBatch batch)
        {
            // The icon is refreshed every frame so a weapon switch shows up immediately.
            SetWeaponIcon();

            // Current ammo is drawn right to left and the slash with the maximum left to right,
            // from anchors 220 and 225 units in from the right margin.
            m_FontHelperLargeDigits.DrawRightToLeft(HeroData.Ammo.ToString(),
                (m_GraphicsDevice.Viewport.Width) - (220 * Main.SCALE_FACTOR_WIDTH) - (m_BorderOffset * Main.SCALE_FACTOR_WIDTH),
                (m_BorderOffset * Main.SCALE_FACTOR_HEIGHT + 15 * Main.SCALE_FACTOR_HEIGHT), -10, batch);

            m_FontHelperSmallDigits.DrawLeftToRight("/" + HeroData.MaxAmmo.ToString(),
                (m_GraphicsDevice.Viewport.Width) - (225 * Main.SCALE_FACTOR_WIDTH) - (m_BorderOffset * Main.SCALE_FACTOR_WIDTH),
                (m_BorderOffset * Main.SCALE_FACTOR_HEIGHT + 15 * Main.SCALE_FACTOR_HEIGHT), -5, batch);

            // The weapon icon is drawn at 70% of its sprite size, 110 units in from the right
            // margin.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width - (110 * Main.SCALE_FACTOR_WIDTH) - (m_BorderOffset * Main.SCALE_FACTOR_WIDTH)),
                                (int)(m_BorderOffset * Main.SCALE_FACTOR_HEIGHT + 10 * Main.SCALE_FACTOR_HEIGHT), 
                                (int)(m_CurrentWeaponIcon.Width * Main.SCALE_FACTOR_WIDTH * 0.7f),
                                (int)(m_CurrentWeaponIcon.Height * Main.SCALE_FACTOR_HEIGHT * 0.7f)), m_CurrentWeaponIcon, Color.White);
        }

        private static void DrawLordCrude(SpriteBatch batch)
        {
            if (Main.GetCurrentLevel().Boss == null)
                return;

            // The boss bar background is anchored to the bottom-right: its right edge sits 155
            // units from the screen's right edge and its bottom 50 units above the screen's
            // bottom.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width - ((m_LordCrudeHealthBgRect.Width + 155) * Main.SCALE_FACTOR_WIDTH)),
                              (int)(m_GraphicsDevice.Viewport.Height - ((m_LordCrudeHealthBgRect.Height + 50) * Main.SCALE_FACTOR_HEIGHT)),
                              (int)(m_LordCrudeHealthBgRect.Width * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_LordCrudeHealthBgRect.Height * Main.SCALE_FACTOR_HEIGHT)), m_LordCrudeHealthBgRect, Color.White);

            // Percent stays 0 at zero health; otherwise it is Health/MaxHealth*100, so 30 of 120
            // gives 25.
            float percent = 0;

            if(Main.GetCurrentLevel().Boss.Health != 0)
                percent = (((float)Main.GetCurrentLevel().Boss.Health / (float)Main.GetCurrentLevel().Boss.MaxHealth) * 100);

            // Unlike the hero bars, the boss bar crops its source to the left part of the sprite;
            // a 300-wide bar at 25% uses 75 pixels.
            Rectangle barRect = new Rectangle(m_LordCrudeHealthRect.X, m_LordCrudeHealthRect.Y, (int)((m_LordCrudeHealthRect.Width/100f)*percent), m_LordCrudeHealthRect.Height);

            // X is the width minus (bar width + 150) units, so the right edge stays fixed and the
            // bar empties from its left end as health drops.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width - ((barRect.Width + 150) * Main.SCALE_FACTOR_WIDTH)),
                              (int)(m_GraphicsDevice.Viewport.Height - ((m_LordCrudeHealthRect.Height + 55) * Main.SCALE_FACTOR_HEIGHT)),
                              (int)(barRect.Width * Main.SCALE_FACTOR_WIDTH),
                              (int)(barRect.Height * Main.SCALE_FACTOR_HEIGHT)), barRect, Color.White);

            // The boss icon sits flush in the bottom-right corner and is drawn last, over the bar.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width - (m_LordCrudeIconRect.Width * Main.SCALE_FACTOR_WIDTH)),
                              (int)(m_GraphicsDevice.Viewport.Height - (m_LordCrudeIconRect.Height * Main.SCALE_FACTOR_HEIGHT)),
                              (int)(m_LordCrudeIconRect.Width * Main.SCALE_FACTOR_WIDTH),
                              (int)(m_LordCrudeIconRect.Height * Main.SCALE_FACTOR_HEIGHT)), m_LordCrudeIconRect, Color.White);
        }

        private static void SetWeaponIcon()
        {
            Weapon weapon = Main.GetWeapon();

            // A weapon type matching none of these cases leaves the previous icon in place.
            switch (weapon.WeaponType)
            {
                case WeaponType.BIOBUBBLER:
                    m_CurrentWeaponIcon = m_WeaponBiobubblerIcoRect;
                    break;
                case WeaponType.PULSATOR:
                    m_CurrentWeaponIcon = m_WeaponPulsatorIcoRect;
                    break;
                case WeaponType.INFLAMINATOR:
                    m_CurrentWeaponIcon = m_WeaponInflaminatorIcoRect;
                    break;
                case WeaponType.FROSTER:
                    m_CurrentWeaponIcon = m_WeaponFrosterIcoRect;
                    break;
            }
        }

        /// <summary>
        /// Draws the eased m_OldScrapAmount rather than the real total, right to left from 270
        /// units past the left margin; the batch passed in must already be begun, as Draw does.
        /// </summary>
        public static void DrawScrapAmount(SpriteBatch batch)
        {
            m_FontHelperLargeDigits.DrawRightToLeft(m_OldScrapAmount.ToString(), 
                ((m_BorderOffset * Main.SCALE_FACTOR_WIDTH) + (270 * Main.SCALE_FACTOR_WIDTH)), (m_BorderOffset * Main.SCALE_FACTOR_HEIGHT + 15 * Main.SCALE_FACTOR_HEIGHT), -10, batch);
        }
    }
}
