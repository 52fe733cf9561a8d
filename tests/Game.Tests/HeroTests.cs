using System.Collections.Generic;
using Bash.Bullets;
using Bash.HeroNS;
using Bash.HUDNS;
using Bash.Levels;
using Bash.Managers;
using Bash.Pickups;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Xunit;

namespace Bash.Tests
{
    /// <summary>The hero as Main.Update drives him, on a floor the test lays at Y = 0.</summary>
    public class HeroTests
    {
        /// <summary>
        /// Ground is laid after StartNewGame, so the flat floor replaces the collision mesh in use
        /// once play begins; the hero is then put on it, and two frames let him settle before a
        /// test reads his state.
        /// </summary>
        static GameRun Play()
        {
            var run = new GameRun();
            run.StartNewGame();
            GameRun.Ground(0);
            Main.GetHero().Reset(Vector3.Zero);
            run.Frames(2);
            return run;
        }

        /// <summary>
        /// Returns the highest Y seen, starting from the hero's height before the jump. Press ticks
        /// twice, then the loop runs 120 more frames and presses Space again when the index equals
        /// secondJumpAfter. A negative value never matches, so -1 gives a single jump. With 2, the
        /// second press starts four frames after the first press began, while the hero is still
        /// rising.
        /// </summary>
        static float PeakAfterJumps(GameRun run, int secondJumpAfter)
        {
            float peak = Main.GetHero().Position.Y;
            run.Press(Keys.Space);
            for (int i = 0; i < 120; i++)
            {
                if (i == secondJumpAfter) run.Press(Keys.Space);
                run.Frames(1);
                peak = System.Math.Max(peak, Main.GetHero().Position.Y);
            }
            return peak;
        }

        [Fact]
        public void KeysMoveAndStrafeMouseTurnsWallsBlock()
        {
            using (var run = Play())
            {
                // A key set down stays down on every frame until it is set up again, so ten frames
                // of W give ten frames of movement along -Z.
                Keyboard.SetKey(Keys.W, true);
                run.Frames(10);
                Keyboard.SetKey(Keys.W, false);
                // The straight ten-frame distance is the yardstick for the diagonal check below.
                float forward = -Main.GetHero().Position.Z;
                Assert.True(forward > 0.5f, "forward " + forward);
                Assert.Equal(0, Main.GetHero().Position.X, 3);

                // Diagonals are scaled by 0.75 on each axis.
                Main.GetHero().Reset(Vector3.Zero);
                // Up counts as forward here, and D strafes right, so the expected move is 0.75 *
                // forward on both -Z and +X. For example, a forward of 2.0 gives 1.5 on each axis.
                Keyboard.SetKey(Keys.Up, true);
                Keyboard.SetKey(Keys.D, true);
                run.Frames(10);
                Keyboard.SetKey(Keys.Up, false);
                Keyboard.SetKey(Keys.D, false);
                Assert.Equal(0.75f * forward, -Main.GetHero().Position.Z, 2);
                Assert.Equal(0.75f * forward, Main.GetHero().Position.X, 2);

                // The mouse's offset from the window's centre turns the hero.
                Main.GetHero().Reset(Vector3.Zero);
                // 512, 384 is the centre of the 1024 by 768 window set in DefaultSettings, so this
                // is an offset of 155 pixels to the right.
                Mouse.SetState(512 + 155, 384, null, 0);
                run.Frames(1);
                Assert.Equal(-0.5f, Main.GetHero().Rotation.Y, 2);
                // Moved on at the same speed while also moving up, it turns as far again.
                Mouse.SetState(512 + 155, 384 - 10, null, 0);
                run.Frames(1);
                Assert.Equal(-1f, Main.GetHero().Rotation.Y, 2);

                // A wall 1 unit ahead stops the hero before it.
                GameRun.Ground(0, -1.5f);
                Main.GetHero().Reset(Vector3.Zero);
                Keyboard.SetKey(Keys.W, true);
                run.Frames(60);
                Keyboard.SetKey(Keys.W, false);
                Assert.True(Main.GetHero().Position.Z > -1.5f, "z " + Main.GetHero().Position.Z);
            }
        }

        [Fact]
        public void PadMovesAwayFromTheCameraRightStickOrbitsAndClickResets()
        {
            using (var run = Play())
            {
                // The pad direction is measured against the camera's starting yaw: DPadUp turns
                // the hero to the camera's yaw plus pi.
                float cameraYaw = Bash.CameraNS.Camera.GetRotation().Y;
                GamePad.SetState(new GamePadState(Vector2.Zero, Vector2.Zero, 0, 0, Buttons.DPadUp));
                run.Frames(10);
                Assert.Equal(cameraYaw + MathHelper.Pi, Main.GetHero().Rotation.Y, 3);
                Assert.True(Main.GetHero().Position.Length() > 0.5f);

                // Full right stick turns the camera 0.05 a frame; inverting X turns it back.
                GamePad.SetState(new GamePadState(Vector2.Zero, new Vector2(1, 0), 0, 0));
                run.Frames(1);
                float turned = Bash.CameraNS.Camera.GetRotation().Y;
                Settings.INVERT_X_AXIS = true;
                run.Frames(1);
                Assert.Equal(cameraYaw, Bash.CameraNS.Camera.GetRotation().Y, 3);
                Assert.NotEqual(cameraYaw, turned);

                // Clicking the right stick resets the camera to a pitch of -0.2, behind the hero
                // at his yaw plus pi.
                GamePad.SetState(new GamePadState(Vector2.Zero, Vector2.Zero, 0, 0, Buttons.RightStick));
                run.Frames(1);
                GamePad.SetState(new GamePadState());
                Assert.Equal(-0.2f, Bash.CameraNS.Camera.GetRotation().X, 3);
                Assert.Equal(Main.GetHero().Rotation.Y + MathHelper.Pi, Bash.CameraNS.Camera.GetRotation().Y, 3);
            }
        }

        [Fact]
        public void JumpArcsAndLandsSecondJumpOnlyWhileRising()
        {
            using (var run = Play())
            {
                float single = PeakAfterJumps(run, -1);
                Assert.True(single > 1, "peak " + single);
                // After 120 frames the single jump has come back down onto the floor at Y = 0.
                Assert.Equal(0, Main.GetHero().Position.Y, 2);

                float twice = PeakAfterJumps(run, 2);
                Assert.True(twice > single + 0.5f, "double " + twice);

                // Past the peak the second press is refused.
                float late = PeakAfterJumps(run, 40);
                Assert.Equal(single, late, 2);

                // Legs at 0 jump weaker.
                HeroData.HealthLegs = 0;
                Assert.True(PeakAfterJumps(run, -1) < single * 0.7f);
            }
        }

        [Fact]
        public void MouseShootsOneAmmoAShotAndNoneWhenEmpty()
        {
            using (var run = Play())
            {
                int ammo = HeroData.Ammo;
                // The cursor stays at the window's centre so that the press does not also turn the
                // hero.
                Mouse.SetState(512, 384, ButtonState.Pressed, 0);
                run.Frames(3);
                Mouse.SetState(512, 384, ButtonState.Released, 0);
                run.Frames(1);
                // The Froster fires once a press.
                Assert.Equal(ammo - 1, HeroData.Ammo);

                // The Pulsator fires every frame the button is held. Its beam is drawn unturned,
                // also after the boss's fire was drawn turned half round.
                Billboard.Draw(Vector3.Zero, 1, 1, BillboardRotation.OneEighty, TECHNIQUE.HighVoltage);
                Main.GetWeapon().WeaponType = WeaponType.PULSATOR;
                ammo = HeroData.Ammo;
                Mouse.SetState(512, 384, ButtonState.Pressed, 0);
                run.Frames(3);
                Mouse.SetState(512, 384, ButtonState.Released, 0);
                run.Frames(1);
                // Three held frames cost three ammo, one for each frame.
                Assert.Equal(ammo - 3, HeroData.Ammo);
                Assert.Equal(Vector2.One, ((Microsoft.Xna.Framework.Graphics.VertexPositionTexture[])GameRun.Field(typeof(Billboard), "m_Vertices"))[0].TextureCoordinate);

                // With the ammo at 0, two held frames must leave the count at 0.
                HeroData.Ammo = 0;
                Mouse.SetState(512, 384, ButtonState.Pressed, 0);
                run.Frames(2);
                Mouse.SetState(512, 384, ButtonState.Released, 0);
                Assert.Equal(0, HeroData.Ammo);
            }
        }

        [Fact]
        public void WheelChangesToNextOrPreviousUnlockedWeapon()
        {
            using (var run = Play())
            {
                // Wheel down: next unlocked weapon; the locked two are skipped.
                Mouse.SetState(512, 384, null, -120);
                run.Frames(1);
                // The ammo cap follows the newly chosen weapon.
                Assert.Equal(WeaponType.PULSATOR, Main.GetWeapon().WeaponType);
                Assert.Equal(Weapon.GetMaxAmmo(WeaponType.PULSATOR), HeroData.MaxAmmo);

                // Once the Inflaminator is unlocked it is the weapon before the Pulsator, and one
                // more step back reaches the Froster.
                Main.GetWeapon().InflaminatorEnabled = true;
                Mouse.SetState(512, 384, null, 120);
                run.Frames(1);
                Assert.Equal(WeaponType.INFLAMINATOR, Main.GetWeapon().WeaponType);
                Mouse.SetState(512, 384, null, 120);
                run.Frames(1);
                Assert.Equal(WeaponType.FROSTER, Main.GetWeapon().WeaponType);
            }
        }

        [Fact]
        public void TouchingPickupsAppliesThem()
        {
            using (var run = Play())
            {
                // The level's Inflaminator pickup.
                var place = new Vector3(251.829f, 17f, -323.534f);
                GameRun.Ground(17);
                Main.GetHero().Reset(place);
                run.Frames(3);
                Assert.True(Main.GetWeapon().InflaminatorEnabled);
                Assert.True(HUD.HasInformaticMessages());

                // The level's first Froster ammo, at the floor's height.
                GameRun.Ground(0);
                Main.GetHero().Reset(new Vector3(-16.440f, 0f, -20.055f));
                // Ammo is set to 1 so that any Froster ammo taken shows up as a rise, while the
                // weapon must stay the Froster.
                HeroData.Ammo = 1;
                run.Frames(3);
                Assert.True(HeroData.Ammo > 1, "ammo " + HeroData.Ammo);
                Assert.Equal(WeaponType.FROSTER, Main.GetWeapon().WeaponType);
            }
        }

        [Fact]
        public void EnemyBulletsHitLegsArmsOrHelmetByHeightAndTheTorso()
        {
            using (var run = Play())
            {
                // With the hero 2.27 high, bullets at 0.3, 1.2 and 2.0 fall in the legs, arms and
                // helmet bands.
                GameRun.GiveHeight(Main.GetHero(), 2.27f);
                foreach (float height in new[] { 0.3f, 1.2f, 2.0f })
                {
                    // One bullet is added per frame at the hero's spot. The asserts add up to 4
                    // points off the struck part and 1 off the torso per bullet, starting from
                    // 100.
                    var bullet = new BulletEnemyGun();
                    bullet.Init(new Vector3(0, height, 0), Vector3.Zero, null, null);
                    BulletManager.Add(bullet);
                    run.Frames(1);
                }
                Assert.Equal(96, HeroData.HealthLegs);
                Assert.Equal(96, HeroData.HealthArms);
                Assert.Equal(96, HeroData.HealthHelmet);
                Assert.Equal(97, HeroData.HealthTorso);

                // A helmet at 0 ends auto-aim; legs at 0 slow the hero.
                HeroData.HealthHelmet = 0;
                HeroData.HealthLegs = 0;
                run.Frames(1);
                Assert.False(Settings.AUTO_LOCK);
                Keyboard.SetKey(Keys.W, true);
                run.Frames(10);
                Keyboard.SetKey(Keys.W, false);
                Assert.True(-Main.GetHero().Position.Z < 0.7f * 1.6f, "z " + Main.GetHero().Position.Z);
            }
        }

        [Fact]
        public void DeathRespawnsAtTheLastSaveWithFullHealth()
        {
            using (var run = Play())
            {
                // The level's Inflaminator pickup is taken before the death.
                GameRun.Ground(17);
                Main.GetHero().Reset(new Vector3(251.829f, 17f, -323.534f));
                run.Frames(3);
                Assert.True(Main.GetWeapon().InflaminatorEnabled);
                GameRun.Ground(0);
                Main.GetHero().Reset(Vector3.Zero);
                // The second save zone's facing.
                Level.LastSaveRotation = -(float)System.Math.PI / 2;

                // The scrap is moved away from its last-save value so that the respawn can be seen
                // to restore it, and a torso of 0 starts the death within two frames.
                HeroData.ScrapAmount = 50;
                HeroData.HealthTorso = 0;
                run.Frames(2);
                Assert.True(Main.GetHero().IsDying());
                // No control while dying.
                Keyboard.SetKey(Keys.W, true);
                run.Frames(30);
                Keyboard.SetKey(Keys.W, false);
                Assert.Equal(0, Main.GetHero().Position.Z, 3);

                // After 200 frames the dying phase is over: the hero stands at LastSavePosition
                // with a full torso and the scrap he had at the last save.
                run.Frames(200);
                Assert.False(Main.GetHero().IsDying());
                Assert.Equal(0, Vector3.Distance(Level.LastSavePosition, Main.GetHero().Position), 2);
                Assert.Equal(100, HeroData.HealthTorso);
                Assert.Equal(HeroData.ScrapAmountAtLastSavePoint, HeroData.ScrapAmount);
                // He faces, and so moves and shoots, along the saved facing.
                Assert.Equal(1, Main.GetHero().Direction.X, 3);
                Assert.Equal(0, Main.GetHero().Direction.Z, 3);
                Assert.DoesNotContain((List<Pickup>)GameRun.Field(typeof(PickupManager), "m_Pickups"),
                    pickup => pickup is PickupWeaponInflaminator);

                // The helicopter, stopped by the death and started again by the second garage
                // door, pauses with the game.
                GameRun.Ground(15.8f);
                Main.GetHero().Reset(new Vector3(240, 15.8f, -550));
                run.Frames(3);
                // Type presses Escape and then waits nine frames, so the pause screen is open
                // before the cue is read.
                run.Type(Keys.Escape);
                // m_HelicopterSound is read from Sound's statics by reflection.
                Assert.True(((Microsoft.Xna.Framework.Audio.Cue)GameRun.Field(typeof(Sound), "m_HelicopterSound")).IsPaused);
            }
        }

        [Fact]
        public void FallingBelowMinus50DiesAtOnceAndPageDownFreezes()
        {
            using (var run = Play())
            {
                // The hero starts just above -50 with the floor dropped to -1000. The loop counts
                // frames until he is back above -1, with a cap of 60, and he must be back at the
                // save point in under 10.
                Main.GetHero().Reset(new Vector3(0, -49.9f, 0));
                // Setting the arms to 50 shows that the respawn restores more than the torso.
                HeroData.HealthArms = 50;
                GameRun.Ground(-1000);
                int frames = 0;
                for (; Main.GetHero().Position.Y < -1 && frames < 60; frames++) run.Frames(1);
                Assert.True(frames < 10, "frames " + frames);
                Assert.Equal(0, Vector3.Distance(Level.LastSavePosition, Main.GetHero().Position), 1);
                Assert.Equal(100, HeroData.HealthArms);

                Main.GetHero().Reset(new Vector3(0, 40, 0));
                // While Page Down is held the hero stays at Y = 40 for 30 frames; once it is
                // released, he falls.
                Keyboard.SetKey(Keys.PageDown, true);
                run.Frames(30);
                Assert.Equal(40, Main.GetHero().Position.Y);
                Keyboard.SetKey(Keys.PageDown, false);
                run.Frames(30);
                Assert.True(Main.GetHero().Position.Y < 40);
            }
        }

        [Fact]
        public void HudCountsScrapUpAndShowsOneMessageAtATime()
        {
            using (var run = Play())
            {
                // The HUD's shown count climbs toward the new total: it reads 10 after one frame
                // and has caught up after 60 more frames.
                HeroData.ScrapAmount += 100;
                run.Frames(1);
                Assert.Equal(10, (int)GameRun.Field(typeof(HUD), "m_OldScrapAmount"));
                run.Frames(60);
                Assert.Equal(HeroData.ScrapAmount, (int)GameRun.Field(typeof(HUD), "m_OldScrapAmount"));

                // No two messages of one type are queued.
                HUD.AddInformaticMessage(new InformaticMessage(InformaticMessageType.SAVE_CHECKPOINT));
                HUD.AddInformaticMessage(new InformaticMessage(InformaticMessageType.SAVE_CHECKPOINT));
                Assert.Equal(1, ((System.Collections.IList)GameRun.Field(typeof(HUD), "m_InformaticMessages")).Count);
                // 60 * 8 frames let the single queued message run out.
                run.Frames(60 * 8);
                Assert.False(HUD.HasInformaticMessages());
            }
        }
    }
}
